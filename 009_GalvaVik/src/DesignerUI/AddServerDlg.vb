' Dialog for adding a database server of a chosen type to a DatabaseServerSelection control. The
' constructor preselects the radio button that matches the type passed in. On OK, the checked
' button decides which server type is added to that control, and the same type is written to
' DesignerSettings.Current. Double-clicking any type button runs the same OK path.
Imports GalvaVik.Designer
Imports BaseClasses.Configuration

Namespace DesignerUI
    Friend Class AddServerDlg

        ''' <summary>
        ''' Control that receives the new server; held from construction until OK is clicked.
        ''' </summary>
        Private _dbCtl As DatabaseServerSelection
        ''' <summary>
        ''' Used only to choose which radio button starts out checked.
        ''' </summary>
        Private _servType As GalvaVik.Designer.DesignerSettings.WhichDatabaseTypeValue

        ''' <summary>
        ''' SetDBType must run after InitializeComponent, because the radio buttons it checks are
        ''' created there.
        ''' </summary>
        Friend Sub New(ByVal dbCtl As DatabaseServerSelection, ByVal servType As DesignerSettings.WhichDatabaseTypeValue)
            MyBase.New()
            _servType = servType
            _dbCtl = dbCtl
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            SetDBType()
        End Sub

        ''' <summary>
        ''' For example, MSSQLAzure checks rbtnSqlAzure. A value that matches none of these branches
        ''' leaves the checked state as the designer set it.
        ''' </summary>
        Private Sub SetDBType()

            If _servType = DesignerSettings.WhichDatabaseTypeValue.MSAccess Then
                rbtnMicrosoftAccess.Checked = True
            ElseIf _servType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServer Then
                rbtnSqlServer.Checked = True
            ElseIf _servType = DesignerSettings.WhichDatabaseTypeValue.MSSQLAzure Then
                rbtnSqlAzure.Checked = True
            ElseIf _servType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServerCE Then
                rbtnSqlServerCE.Checked = True
            ElseIf _servType = DesignerSettings.WhichDatabaseTypeValue.Oracle Then
                rbtnOracle.Checked = True
            ElseIf _servType = DesignerSettings.WhichDatabaseTypeValue.MySQL Then
                rbtnMySql.Checked = True
            End If

        End Sub

        ''' <summary>
        ''' The support check comes first, so when it fails no server is added and the settings stay
        ''' unchanged.
        ''' </summary>
        Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

            If WizardUtils.IsMultipleDatabaseSupported() = False Then
                ' On a modal dialog, setting Abort closes it and tells the caller nothing was
                ' added.
                Me.DialogResult = DialogResult.Abort
                Exit Sub
            End If

            ' Each branch pairs a ServerType with the matching WhichDatabaseTypeValue. Adding a
            ' new type therefore needs a button, a branch here and a branch in SetDBType. If no
            ' button is checked, nothing happens.
            If rbtnSqlServer.Checked Then
                Me._dbCtl.AddNewServer(DatabaseConnection.ServerType.MS_SQL_SERVER)
                DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServer
            ElseIf rbtnSqlAzure.Checked Then
                Me._dbCtl.AddNewServer(DatabaseConnection.ServerType.MS_SQL_AZURE)
                DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSSQLAzure
            ElseIf rbtnSqlServerCE.Checked Then
                Me._dbCtl.AddNewServer(DatabaseConnection.ServerType.MS_SQL_SERVER_CE)
                DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSSQLServerCE
            ElseIf rbtnMicrosoftAccess.Checked Then
                Me._dbCtl.AddNewServer(DatabaseConnection.ServerType.MS_ACCESS)
                DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MSAccess
            ElseIf rbtnOracle.Checked Then
                Me._dbCtl.AddNewServer(DatabaseConnection.ServerType.Oracle)
                DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.Oracle
            ElseIf rbtnMySql.Checked Then
                Me._dbCtl.AddNewServer(DatabaseConnection.ServerType.MySQL)
                DesignerSettings.Current.DatabaseType = DesignerSettings.WhichDatabaseTypeValue.MySQL
            End If

        End Sub

        ''' <summary>
        ''' PerformClick sends each double-click through btnOk_Click, so the support check and the
        ''' type mapping apply to it as well.
        ''' </summary>
        Private Sub rbtnSqlServer_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnSqlServer.DoubleClick
            btnOk.PerformClick()
        End Sub

        Private Sub rbtnSqlAzure_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnSqlAzure.DoubleClick
            btnOk.PerformClick()
        End Sub

        Private Sub rbtnSqlServerCE_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnSqlServerCE.DoubleClick
            btnOk.PerformClick()
        End Sub

        Private Sub rbtnMicrosoftAccess_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnMicrosoftAccess.DoubleClick
            btnOk.PerformClick()
        End Sub

        Private Sub rbtnOracle_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnOracle.DoubleClick
            btnOk.PerformClick()
        End Sub

        Private Sub rbtnMySql_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnMySql.DoubleClick
            btnOk.PerformClick()
        End Sub
    End Class
End Namespace
