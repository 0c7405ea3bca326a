namespace AutoCAD.Extensions.Civil.Properties {
    /// <summary>
    ///   Класс ресурса со строгой типизацией для поиска локализованных строк и пр.
    /// </summary>
    // Этот класс создан автоматически классом StronglyTypedResourceBuilder
    // с помощью такого средства, как ResGen или Visual Studio.
    // Чтобы добавить или удалить член, измените файл .ResX и снова запустите ResGen
    // с параметром /str или перестройте свой проект VS.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources() {
        }
        
        /// <summary>
        ///   Возвращает кэшированный экземпляр ResourceManager, использованный этим классом.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("AutoCAD.Extensions.Civil.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Перезаписывает свойство CurrentUICulture текущего потока для всех
        ///   обращений к ресурсу с помощью этого класса ресурса со строгой типизацией.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static System.Drawing.Bitmap alignment {
            get {
                object obj = ResourceManager.GetObject("alignment", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap Corridor {
            get {
                object obj = ResourceManager.GetObject("Corridor", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static string ErrorNoAlignmentToPickOffset {
            get {
                return ResourceManager.GetString("ErrorNoAlignmentToPickOffset", resourceCulture);
            }
        }
        
        internal static string ErrorNoAlignmentToPickStation {
            get {
                return ResourceManager.GetString("ErrorNoAlignmentToPickStation", resourceCulture);
            }
        }
        
        internal static System.Drawing.Bitmap FeatureLineStyle {
            get {
                object obj = ResourceManager.GetObject("FeatureLineStyle", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap GenericPickObject {
            get {
                object obj = ResourceManager.GetObject("GenericPickObject", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static string PickAlignment {
            get {
                return ResourceManager.GetString("PickAlignment", resourceCulture);
            }
        }
        
        internal static string PickOffset {
            get {
                return ResourceManager.GetString("PickOffset", resourceCulture);
            }
        }
        
        internal static string PickOffsetAlignment {
            get {
                return ResourceManager.GetString("PickOffsetAlignment", resourceCulture);
            }
        }
        
        internal static string PickStation {
            get {
                return ResourceManager.GetString("PickStation", resourceCulture);
            }
        }
        
        internal static string PickSurface {
            get {
                return ResourceManager.GetString("PickSurface", resourceCulture);
            }
        }
        
        internal static System.Drawing.Bitmap PointGroup {
            get {
                object obj = ResourceManager.GetObject("PointGroup", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap Profile {
            get {
                object obj = ResourceManager.GetObject("Profile", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
        
        internal static System.Drawing.Bitmap StationPick {
            get {
                object obj = ResourceManager.GetObject("StationPick", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }
    }
}
