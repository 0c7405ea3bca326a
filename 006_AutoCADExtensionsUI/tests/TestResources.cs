namespace AutoCADExtensionsUI.Tests
{
    /// <summary>Names TestResources.resx for a ResourceManager, as a plug-in's Properties.Resources does.</summary>
    public class TestResources { }
}
