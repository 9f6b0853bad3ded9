' Declares app-wide subject identifiers as public, writable module fields, and a settings class
' whose single shared instance is created once and exposed through Default.
Imports C1.WPF
Imports System
Imports System.Windows

Module mdlSubject_E
	Public MY_SUBJECT_CODE As String = "P"
	Public MY_SUBJECT_JPN As String = "物理"
	Public MY_SUBJECT_ENG As String = "Physics"
	Public MY_SERIAL_MASTER As String = "XXXX-XXXX-XXXX-XXXX"
End Module

Namespace My
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "15.1.0.0"),
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
Partial Friend NotInheritable Class MySettings
	Inherits Global.System.Configuration.ApplicationSettingsBase

	''' <summary>
	''' Built at type initialization and wrapped by Synchronized, so property access from several
	''' threads is serialized; Default returns this same object every time.
	''' </summary>
	Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

	Public Shared ReadOnly Property [Default]() As MySettings
		Get
			Return defaultInstance
		End Get
	End Property
End Class
End Namespace
