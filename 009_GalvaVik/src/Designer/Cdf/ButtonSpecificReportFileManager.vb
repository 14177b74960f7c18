' Tracks pending button renames for one definition file so that the report and Word files named
' after each button can follow the new names. GetInstance keeps one manager per path in a shared
' list and creates it on first request. While scanning that list, it throws if a manager for any
' other path still holds renames; RemoveInstance drops a path's manager. Both AddToRenameList
' overloads feed old/new pairs into two parallel lists whose indexes line up, and they collapse
' chained renames into one pair from the earliest name to the latest.
Option Strict On
Option Explicit On

Namespace Designer.Cdf

    Class ButtonSpecificReportFileManager
        Private cdfPath As String
        Private oldButtonList As ArrayList
        Private newButtonList As ArrayList

        ''' <summary>
        ''' Shared by all callers and created on the first GetInstance call, with at most one
        ''' manager per path; paths are matched with case-sensitive Equals.
        ''' </summary>
        Private Shared instances As ArrayList
        Friend Shared Shadows Function GetInstance(ByVal cdfPath As String) As ButtonSpecificReportFileManager
            Dim buttonSpecificReportManager As ButtonSpecificReportFileManager = Nothing

            If IsNothing(instances) Then
                instances = New ArrayList
            End If

            Dim instance As ButtonSpecificReportFileManager
            ' The loop runs over the whole list even after a match, so pending renames in another
            ' path's manager throw even when this path's manager already exists.
            For Each instance In instances
                If instance.cdfPath.Equals(cdfPath) Then
                    buttonSpecificReportManager = instance
                Else
                    If instance.oldButtonList.Count <> 0 OrElse instance.newButtonList.Count <> 0 Then
                        'this should never happen, but just in case
                        Throw New System.Exception("Fail on table specific file manager!")
                    End If
                End If
            Next

            If IsNothing(buttonSpecificReportManager) Then
                buttonSpecificReportManager = New ButtonSpecificReportFileManager(cdfPath)
                instances.Add(buttonSpecificReportManager)
            End If

            Return buttonSpecificReportManager
        End Function

        Friend Shared Sub RemoveInstance(ByVal cdfPath As String)
            Dim buttonSpecificReportManager As ButtonSpecificReportFileManager = Nothing
            If Not IsNothing(instances) Then
                Dim instance As ButtonSpecificReportFileManager
                For Each instance In instances
                    If instance.cdfPath.Equals(cdfPath) Then
                        buttonSpecificReportManager = instance
                        Exit For
                    End If
                Next

                If Not IsNothing(buttonSpecificReportManager) Then
                    'Remove the manager instance when table is deleted.
                    instances.Remove(buttonSpecificReportManager)

                    'Don't rename files yet

                End If
            End If

        End Sub


        Private Sub New(ByVal cdfPath As String)
            Me.cdfPath = cdfPath
            Me.oldButtonList = New ArrayList
            Me.newButtonList = New ArrayList
        End Sub


        Friend Sub AddToRenameList(ByVal oldButtonName As String, ByVal newButtonName As String)
            If IsNothing(oldButtonName) OrElse IsNothing(newButtonName) Then
                Exit Sub
            End If

            If Me.oldButtonList.Count <> Me.newButtonList.Count Then
                Throw New System.Exception("Button Specific Report File Manager fails!")
            End If

            Dim i As Integer
            ' If oldButtonName is the current name in an earlier pair, that pair is removed and
            ' its original name is carried forward: pending A→B followed by B→C leaves A→C, and
            ' A→B followed by B→A leaves nothing, because the names are then equal below.
            For i = 0 To Me.oldButtonList.Count - 1
                If Me.newButtonList.Item(i).Equals(oldButtonName) Then
                    oldButtonName = CType(Me.oldButtonList.Item(i), String)
                    Me.oldButtonList.RemoveAt(i)
                    Me.newButtonList.RemoveAt(i)
                    Exit For
                End If
            Next

            If Not oldButtonName.Equals(newButtonName) Then
                Me.oldButtonList.Add(oldButtonName)
                Me.newButtonList.Add(newButtonName)
            End If

        End Sub

        Friend Sub AddToRenameList(ByVal oldCbf As ComponentDefinition, ByVal newCbf As ComponentDefinition)
            ' Only a rename is recognised, so definitions whose group counts differ (a button
            ' added or deleted) are ignored.
            If oldCbf.subComponentAttributeGroups.Count <> newCbf.subComponentAttributeGroups.Count Then
                Exit Sub
            End If

            '''Get the original name and the new name 
            Dim originalName As String = Nothing
            Dim newName As String = Nothing

            Dim newGrpEnum As IEnumerator = newCbf.subComponentAttributeGroups.GetEnumerator()
            Dim oldGrpEnum As IEnumerator = oldCbf.subComponentAttributeGroups.GetEnumerator()
            Dim isFound As Boolean = False
            ' The first new group whose Name is not a key of the old definition gives one name,
            ' and the second loop finds the first old name that is missing from the new
            ' definition; a name left Nothing makes the overload above do nothing.
            While (newGrpEnum.MoveNext)
                Dim newEntry As DictionaryEntry = CType(newGrpEnum.Current(), DictionaryEntry)
                Dim newgrp As ComponentAttributeGroup = CType(newEntry.Value(), ComponentAttributeGroup)
                Dim newName1 As String = newgrp.GetAttribute("Name", Nothing)

                If IsNothing(oldCbf.subComponentAttributeGroups(newName1)) Then
                    originalName = newName1
                    Exit While
                End If
            End While

            While (oldGrpEnum.MoveNext)
                Dim oldEntry As DictionaryEntry = CType(oldGrpEnum.Current(), DictionaryEntry)
                Dim oldgrp As ComponentAttributeGroup = CType(oldEntry.Value, ComponentAttributeGroup)
                Dim oldName As String = oldgrp.GetAttribute("Name", Nothing)

                If IsNothing(newCbf.subComponentAttributeGroups(oldName)) Then
                    newName = oldName
                    Exit While
                End If
            End While

            ' The name found only in the old definition goes first and the name found only in the
            ' new one second: groups {OK, Save} becoming {OK, Store} record Save→Store.
            AddToRenameList(newName, originalName)

        End Sub


        'Generate the file name for each associated .report file.
        Private Function PDFFileName(ByVal buttonName As String) As String
            ' Keeps the path up to its last dot and inserts the button name, so "C:\app\Main.cdf"
            ' with "Print" gives "C:\app\Main.Print.report". For a path without a dot, LastIndexOf
            ' returns -1 and Substring throws.
            Return Me.cdfPath.Substring(0, Me.cdfPath.LastIndexOf(".")) & "." & buttonName & ".report"
        End Function

        'Generate the file name for each associated .word file.
        Private Function WordFileName(ByVal buttonName As String) As String
            Return Me.cdfPath.Substring(0, Me.cdfPath.LastIndexOf(".")) & "." & buttonName & ".word"
        End Function


    End Class

End Namespace
