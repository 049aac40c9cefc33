/*
 * Sends user messages to a Windows message box, to the console, or to both, depending on
 * DoMessageForm and DoMessageConsole. Translation goes through an optional NLS instance given to
 * the constructor. Show overloads that take a chapter treat the text as a key, translate it and
 * end in ShowMessage. GetAnswer overloads do the same but end in ShowQuestion, which returns a
 * DialogResult. Without an NLS instance, keyed texts appear as the raw key. Both output flags
 * start false, so nothing appears until a caller turns one on.
 */
using System;
using System.Windows.Forms;
using VALRETIA.Framework.Text;

namespace VALRETIA.Common
{
    class Messages
    {
        /// <summary>
        /// Severity picks the message box icon and adds a "(Warning)" or "(Error)" tag on the
        /// console; in ShowMessage only Normal messages are held back outside verbose mode.
        /// </summary>
        public enum ESeverty
        {
            Normal,
            Warning,
            Error
        }
        private NLS Translation;

        /// <summary>
        /// Defaults used by the short overloads: an OK button, the first button as default, and
        /// Normal severity.
        /// </summary>
        public Messages()
        {
            Translation = null;
            DefaultBottons = MessageBoxButtons.OK;
            DefaultDefaultBotton = MessageBoxDefaultButton.Button1;
            DefaultSeverity = ESeverty.Normal;
        }

        /// <summary>
        /// Chains to the parameterless constructor, so the defaults are set before the translation
        /// is stored.
        /// </summary>
        public Messages(NLS translate)
            : this()
        {
            Translation = translate;
        }

        public bool DoMessageForm { get; set; }
        public bool DoMessageConsole { get; set; }
        public string MessageCaption { get; set; }
        public ESeverty DefaultSeverity { get; set; }
        public MessageBoxButtons DefaultBottons { get; set; }
        public MessageBoxDefaultButton DefaultDefaultBotton { get; set; }
        public bool VerboseMode { get; set; }

        /// <summary>
        /// Uses DefaultSeverity, which is Normal unless changed, so such messages reach the console
        /// only in verbose mode.
        /// </summary>
        public void Show(string messageText)
        {
            ShowMessage(messageText, DefaultSeverity);
        }

        public void Show(string messageText, ESeverty severity)
        {
            ShowMessage(messageText, severity);
        }

        /// <summary>
        /// messageText is passed as a key together with transChapter to NLTranslate; without an NLS
        /// instance the key itself is shown.
        /// </summary>
        public void Show(string messageText, ESeverty severity, string transChapter)
        {
            string trans = messageText;
            if (Translation != null)
            {
                trans = Translation.NLTranslate(transChapter, messageText);
            }
            ShowMessage(trans, severity);
        }

        /// <summary>
        /// Opt1, and Opt2 in the next overload, go to NLTranslate with the key. Without an NLS
        /// instance they are dropped and only messageText is shown.
        /// </summary>
        public void Show(string messageText, ESeverty severity, string transChapter, string Opt1)
        {
            string trans = messageText;
            if (Translation != null)
            {
                trans = Translation.NLTranslate(transChapter, messageText, Opt1);
            }
            ShowMessage(trans, severity);
        }

        public void Show(string messageText, ESeverty severity, string transChapter, string Opt1, string Opt2)
        {
            string trans = messageText;
            if (Translation != null)
            {
                trans = Translation.NLTranslate(transChapter, messageText, Opt1, Opt2);
            }
            ShowMessage(trans, severity);
        }

        /// <summary>
        /// No GetAnswer overload takes a severity, so questions always use DefaultSeverity;
        /// overloads without a buttons parameter use DefaultBottons.
        /// </summary>
        public DialogResult GetAnswer(string messageText)
        {
            return GetAnswer(messageText, DefaultBottons);
        }
        public DialogResult GetAnswer(string messageText, MessageBoxButtons buttons)
        {
            return ShowQuestion(messageText, DefaultSeverity, buttons, DefaultDefaultBotton);
        }

        public DialogResult GetAnswer(string messageText, string transChapter)
        {
            string trans = messageText;
            if (Translation != null)
            {
                trans = Translation.NLTranslate(transChapter, messageText);
            }
            return ShowQuestion(trans, DefaultSeverity, DefaultBottons, DefaultDefaultBotton);
        }

        public DialogResult GetAnswer(string messageText, MessageBoxButtons buttons, string transChapter, string Opt1)
        {
            string trans = messageText;
            if (Translation != null)
            {
                trans = Translation.NLTranslate(transChapter, messageText, Opt1);
            }
            return ShowQuestion(trans, DefaultSeverity, buttons, DefaultDefaultBotton);
        }

        public DialogResult GetAnswer(string messageText, MessageBoxButtons buttons, string transChapter, string Opt1, string Opt2)
        {
            string trans = messageText;
            if (Translation != null)
            {
                trans = Translation.NLTranslate(transChapter, messageText, Opt1, Opt2);
            }
            return ShowQuestion(trans, DefaultSeverity, buttons, DefaultDefaultBotton);
        }
        
        /// <summary>
        /// Form and console output are independent, so with both flags set a message is shown in a
        /// box and also written out. On the console the line reads "[timestamp]Caption(Error)::
        /// text"; a null caption simply adds nothing.
        /// </summary>
        private void ShowMessage(string message, ESeverty severity)
        {
            if (DoMessageForm)
            {
                MessageBoxIcon mbIcon = MessageBoxIcon.None;
                switch (severity)
                {
                    case ESeverty.Normal:
                        mbIcon = MessageBoxIcon.None;
                        break;
                    case ESeverty.Warning:
                        mbIcon = MessageBoxIcon.Asterisk;
                        break;
                    case ESeverty.Error:
                        mbIcon = MessageBoxIcon.Exclamation;
                        break;
                }
                // The box always has only an OK button, whatever DefaultBottons holds.
                MessageBox.Show(message, MessageCaption, MessageBoxButtons.OK, mbIcon);
            }
            if (DoMessageConsole)
            {
                string sev = "";
                bool AlsoVerbose = false;
                // Warnings and errors are printed even when VerboseMode is off; Normal messages
                // need VerboseMode.
                if (severity != ESeverty.Normal)
                {
                    sev = "(" + severity.ToString() + ")";
                    AlsoVerbose = true;
                }
                if (VerboseMode || AlsoVerbose)
                {
                    Console.WriteLine(TimeStamp() + MessageCaption + sev + ":: " + message);
                }
            }
        }

        /// <summary>
        /// On the console no user input is read: without the message box, the answer is the
        /// default button of the chosen button set.
        /// </summary>
        private DialogResult ShowQuestion(string message, ESeverty severity, MessageBoxButtons btn,
           MessageBoxDefaultButton def)
        {
            DialogResult returnValue = DialogResult.None;
            if (DoMessageForm)
            {
                MessageBoxIcon mbIcon = MessageBoxIcon.Question;
                switch (severity)
                {
                    case ESeverty.Normal:
                        mbIcon = MessageBoxIcon.Question;
                        break;
                    case ESeverty.Warning:
                        mbIcon = MessageBoxIcon.Asterisk;
                        break;
                    case ESeverty.Error:
                        mbIcon = MessageBoxIcon.Exclamation;
                        break;
                }
                returnValue = MessageBox.Show(message, MessageCaption, btn, mbIcon, def);
            }
            if (DoMessageConsole)
            {
                // The answer is derived from the default button only when no box was shown; with a
                // box, the box's own answer is logged.
                if (!DoMessageForm)
                {
                    // Examples: YesNoCancel with Button2 gives No. OKCancel with Button3 gives
                    // None, because that set has no third button. A set not listed here, such as
                    // OK, gives OK whatever the default.
                    switch (btn)
                    {
                        case MessageBoxButtons.AbortRetryIgnore:
                            if (def == MessageBoxDefaultButton.Button1)
                            {
                                returnValue = DialogResult.Abort;
                            }
                            else if (def == MessageBoxDefaultButton.Button2)
                            {
                                returnValue = DialogResult.Retry;
                            }
                            else if (def == MessageBoxDefaultButton.Button3)
                            {
                                returnValue = DialogResult.Ignore;
                            }
                            break;
                        case MessageBoxButtons.OKCancel:
                            if (def == MessageBoxDefaultButton.Button1)
                            {
                                returnValue = DialogResult.OK;
                            }
                            else if (def == MessageBoxDefaultButton.Button2)
                            {
                                returnValue = DialogResult.Cancel;
                            }
                            else if (def == MessageBoxDefaultButton.Button3)
                            {
                                returnValue = DialogResult.None;
                            }
                            break;
                        case MessageBoxButtons.RetryCancel:
                            if (def == MessageBoxDefaultButton.Button1)
                            {
                                returnValue = DialogResult.Retry;
                            }
                            else if (def == MessageBoxDefaultButton.Button2)
                            {
                                returnValue = DialogResult.Cancel;
                            }
                            else if (def == MessageBoxDefaultButton.Button3)
                            {
                                returnValue = DialogResult.None;
                            }
                            break;
                        case MessageBoxButtons.YesNo:
                            if (def == MessageBoxDefaultButton.Button1)
                            {
                                returnValue = DialogResult.Yes;
                            }
                            else if (def == MessageBoxDefaultButton.Button2)
                            {
                                returnValue = DialogResult.No;
                            }
                            else if (def == MessageBoxDefaultButton.Button3)
                            {
                                returnValue = DialogResult.None;
                            }
                            break;
                        case MessageBoxButtons.YesNoCancel:
                            if (def == MessageBoxDefaultButton.Button1)
                            {
                                returnValue = DialogResult.Yes;
                            }
                            else if (def == MessageBoxDefaultButton.Button2)
                            {
                                returnValue = DialogResult.No;
                            }
                            else if (def == MessageBoxDefaultButton.Button3)
                            {
                                returnValue = DialogResult.Cancel;
                            }
                            break;
                        default:
                            returnValue = DialogResult.OK;
                            break;
                    }
                }
                string sev = "";
                if (severity != ESeverty.Normal)
                {
                    sev = "(" + severity.ToString() + ")";
                }
                // Questions are logged regardless of VerboseMode, with the answer appended after
                // "-->".
                Console.WriteLine(TimeStamp() + MessageCaption + sev + ":: " + message + "-->" + returnValue.ToString());
            }
            return returnValue;
        }

        private string TimeStamp()
        {
            // The "u" pattern is the universal sortable form ending in Z, applied to local time
            // without any conversion.
            return "[" + System.DateTime.Now.ToString("u") + "]";
        }
    }
}
