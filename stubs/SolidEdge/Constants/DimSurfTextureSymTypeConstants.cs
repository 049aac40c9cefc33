// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
namespace SolidEdgeConstants_VALRETIA
{
    public enum DimSurfTextureSymTypeConstants
    {
        igDimSurfTextureSymBasicNoMaterialRemoval = 0,
        igDimSurfTextureSymBasicMaterialRemoval = 1,
        igDimSurfTextureSymBasicMaterialRemovalOptional = 2,
        igDimSurfTextureSymBasicExpandedNoMaterialRemoval = 3,
        igDimSurfTextureSymBasicExpandedMaterialRemoval = 4,
        igDimSurfTextureSymBasicExpandedMaterialRemovalOptional = 5
    }
}
