namespace bravelia.ASAP2If.Properties {
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.14.0.0")]
    public sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.SettingsBase.Synchronized(new Settings())));

        public static Settings Default => defaultInstance;
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool CANLogShowCMD {
            get {
                return ((bool)(this["CANLogShowCMD"]));
            }
            set {
                this["CANLogShowCMD"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool CANLogShowRES {
            get {
                return ((bool)(this["CANLogShowRES"]));
            }
            set {
                this["CANLogShowRES"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool CANLogGrid {
            get {
                return ((bool)(this["CANLogGrid"]));
            }
            set {
                this["CANLogGrid"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        public global::bravelia.Comm.CAN.CANFilterIDs CANIDFilter {
            get {
                return ((global::bravelia.Comm.CAN.CANFilterIDs)(this["CANIDFilter"]));
            }
            set {
                this["CANIDFilter"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        public global::bravelia.Comm.LIN.LINFilterIDs LINIDFilter {
            get {
                return ((global::bravelia.Comm.LIN.LINFilterIDs)(this["LINIDFilter"]));
            }
            set {
                this["LINIDFilter"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool J1939LogShowCMD {
            get {
                return ((bool)(this["J1939LogShowCMD"]));
            }
            set {
                this["J1939LogShowCMD"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool J1939LogShowRES {
            get {
                return ((bool)(this["J1939LogShowRES"]));
            }
            set {
                this["J1939LogShowRES"] = value;
            }
        }

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        public global::bravelia.Comm.CAN.CANFilterIDs J1939IDFilter {
            get {
                return ((global::bravelia.Comm.CAN.CANFilterIDs)(this["J1939IDFilter"]));
            }
            set {
                this["J1939IDFilter"] = value;
            }
        }

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("3")]
        public int LogTimeDecimalCount {
            get {
                return ((int)(this["LogTimeDecimalCount"]));
            }
            set {
                this["LogTimeDecimalCount"] = value;
            }
        }
        
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public bool LINLogShowCMD {
            get {
                return ((bool)(this["LINLogShowCMD"]));
            }
            set {
                this["LINLogShowCMD"] = value;
            }
        }
        
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool LINLogShowRES {
            get {
                return ((bool)(this["LINLogShowRES"]));
            }
            set {
                this["LINLogShowRES"] = value;
            }
        }
    }
}
