Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' Run inside an install domain (DesignerInstall.Create): the main window as DoMain's body opens it, past
' InitializeMainForm's licence loop (the first-activation flag cleared).
Friend Module DesignerWindow

    Friend Sub Pump(seconds As Double)
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        While DateTime.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ' Creates MainForm(args) as the program does and shows it, with no application open.
    Friend Function Show() As MainForm
        ' The constructor reads the framework from the current application settings: before an application is open
        ' they are the defaults.
        GalvaVik.Designer.AppInfoSettings.ReplaceWith(GalvaVik.Designer.AppInfoSettings.CreateApplicationSettings(New GalvaVik.Designer.AppwizardOptions()))
        Dim form As New MainForm(New String() {})
        GetType(MainForm).GetField("_initialActivation", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, False)
        form.Show()
        ContextManager.SetNoOpenApplication()
        Pump(1)
        Return form
    End Function

    ' The control and every control under it, breadth first.
    Friend Function AllControls(root As Control) As List(Of Control)
        Return BreadthFirst(root, Function(c) c.Controls.Cast(Of Control)())
    End Function

    ' The root and everything under it, breadth first.
    Friend Function BreadthFirst(Of T)(root As T, children As Func(Of T, IEnumerable(Of T))) As List(Of T)
        Dim found As New List(Of T) From {root}
        Dim i As Integer = 0
        While i < found.Count
            found.AddRange(children(found(i)))
            i += 1
        End While
        Return found
    End Function

    <Runtime.InteropServices.DllImport("libX11")>
    Private Function XSetInputFocus(display As IntPtr, window As IntPtr, revertTo As Integer, time As IntPtr) As Integer
    End Function

    ' What a window manager does when the user clicks in the form: gives its window the input focus (the form becomes
    ' the active form).
    Friend Sub GiveInputFocus(form As Form)
        Dim display As IntPtr = CType(GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("DisplayHandle", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IntPtr)
        Dim hwnd As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.Hwnd").GetMethod("ObjectFromHandle").Invoke(Nothing, {form.Handle})
        XSetInputFocus(display, CType(hwnd.GetType().GetProperty("WholeWindow").GetValue(hwnd), IntPtr), 2, IntPtr.Zero)
        Pump(0.5)
    End Sub

    ' What a user does who selects a property in the grid and types a value (Enter): the item is selected and the text
    ' given to the grid's own typed-edit path (GridEntry.SetValue), which converts it and raises PropertyValueChanged.
    ' Returns the grid's error text, or Nothing.
    Friend Function TypeInGrid(grid As PropertyGrid, label As String, text As String) As String
        Dim item As GridItem = GridProperty(grid, label)
        item.Select()
        Pump(0.2)
        Dim setValue As MethodInfo = item.GetType().GetMethod("SetValue", {GetType(Object), GetType(String).MakeByRefType()})
        Dim args As Object() = {text, Nothing}
        setValue.Invoke(item, args)
        Pump(0.5)
        Return CStr(args(1))
    End Function

    ' The grid's property item of the label.
    Friend Function GridProperty(grid As PropertyGrid, label As String) As GridItem
        Dim root As GridItem = grid.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Return BreadthFirst(root, Function(g) g.GridItems.Cast(Of GridItem)()).First(Function(g) g.Label = label AndAlso g.GridItemType = GridItemType.Property)
    End Function

End Module
