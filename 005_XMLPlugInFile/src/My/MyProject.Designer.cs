namespace XMLPlugInFile.My {
    /// <summary>
    ///     Provides programmatic access to the application object.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.ApplicationDesigner.ApplicationCodeGenerator" +
        "", "16.0.0.0")]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::Microsoft.VisualBasic.HideModuleNameAttribute()]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    internal static class MyProject {
        
        private static global::XMLPlugInFile.My.MyApplication m_application;
        
        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Application")]
        internal static global::XMLPlugInFile.My.MyApplication Application {
            get {
                if (m_application == null) {
                    m_application = new global::XMLPlugInFile.My.MyApplication();
                }
                return m_application;
            }
        }
    }
}
