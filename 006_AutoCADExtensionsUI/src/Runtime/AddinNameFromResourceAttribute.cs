using System;
using System.Resources;

namespace AutoCAD.Extensions.UI.Runtime
{
    [AttributeUsage(AttributeTargets.Assembly)]
    public class AddinNameFromResourceAttribute : System.Attribute
    {
        private readonly Lazy<ResourceManager> RibbonResources;

        /// <summary>
        /// Get or set the resource key for the title.
        /// Use <see cref="GetTitle()"/> to obtain the localized value from the string resource file.<br/>
        /// cf. <see href="https://msdn.microsoft.com/en-us/library/system.resources.resourcemanager(v=vs.110).aspx">How to: Retrieve Resources with the ResourceManager
        /// </see><br/>
        /// </summary>
        public string TitleKey { get; set; }

        public string GetTitle()
        {
            if (string.IsNullOrEmpty(TitleKey))
            {
                return string.Empty;
            }
            return RibbonResources.Value.GetString(TitleKey) ?? TitleKey;
        }

        public AddinNameFromResourceAttribute(Type ribbonResources)
        {
            this.RibbonResources = new Lazy<ResourceManager>(()=>new ResourceManager(ribbonResources));
        }
    }
}
