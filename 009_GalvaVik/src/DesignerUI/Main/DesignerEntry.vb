' Process entry point: it runs on a single-threaded apartment, as Windows Forms requires, and
' passes the command-line arguments straight to MainForm.DoMain.
Imports System
Namespace DesignerUI.Main
Public Module DesignerEntry
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
   <STAThread()> _
       Sub Main(ByVal args() As [String])
        MainForm.DoMain(args)
    End Sub
End Module
End Namespace
