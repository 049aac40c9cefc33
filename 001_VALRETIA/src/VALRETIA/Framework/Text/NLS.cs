using System.IO;
using System.Xml.Linq;

namespace VALRETIA.Framework.Text
{
    /// <summary>
    /// The texts of one program in one language, read from "title_language.xml" in the given
    /// directory: one element per chapter holding one element per key. A missing text gives its
    /// key back.
    /// </summary>
    public class NLS
    {
        readonly XElement Texts;

        public NLS(string title, string language, string path)
        {
            string fileName = Path.Combine(path, title + "_" + language + ".xml");
            Texts = File.Exists(fileName) ? XDocument.Load(fileName).Root : new XElement("Texts");
        }

        /// <summary>
        /// The options fill the text's {0} and {1}.
        /// </summary>
        public string NLTranslate(string chapter, string key, params object[] options)
        {
            string text = Find(chapter, key);
            if (text == null)
            {
                return key;
            }
            return options.Length == 0 ? text : string.Format(text, options);
        }

        /// <summary>
        /// Takes "Chapter.Key"; status is 0 when the text was found and 1 when it is missing.
        /// </summary>
        public string GetNLString(string chapterKey, ref int status)
        {
            int dot = chapterKey.IndexOf('.');
            string text = dot > 0 ? Find(chapterKey.Substring(0, dot), chapterKey.Substring(dot + 1)) : null;
            status = text == null ? 1 : 0;
            return text ?? chapterKey;
        }

        string Find(string chapter, string key)
        {
            return (string)Texts.Element(chapter)?.Element(key);
        }
    }
}
