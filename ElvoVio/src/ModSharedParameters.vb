' Manages shared parameters in the active Revit document and reports parameter values.
' AddParameter and DelParameter point the application at the shared parameter file in
' curParameterFile, find the group named curParameterGroup and fetch the definition named
' curParameter. They then insert or remove its instance binding inside a transaction.
' BindParameter looks up a fixed group and definition in a text file beside the add-in assembly,
' and ChangeParameter writes a fixed value to an element's family name parameter.
' GetElementParameterInformation builds one text line per parameter through
' GetParameterInformation and shows them in one dialog, and failures are reported in a message box
' rather than passed to the caller.
Imports System.IO
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports System.Reflection
Module ModSharedParameters

    Public Sub AddParameter(uiapp As UIApplication, id As ElementId)

        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = uidoc.Document

        ' The category comes from the shared curParameterCategory, so that field must be set
        ' before the call.
        Dim myCategory As Category = curParameterCategory
        ' Create a Category Set and add your Category
        Dim myCategories As CategorySet = app.Create.NewCategorySet
        Try
            myCategories.Insert(myCategory)
            ' Open the Category's parameter group
            app.SharedParametersFilename = curParameterFile
            ' SharedParametersFilename is an application-wide setting, assigned first so that
            ' OpenSharedParameterFile reads curParameterFile; unlike DelParameter, this method
            ' does not put the previous file name back.
            Dim sharedParameterFile As DefinitionFile = app.OpenSharedParameterFile
            Dim myGroups As DefinitionGroups = sharedParameterFile.Groups
            For Each sharedParameterGroup As DefinitionGroup In myGroups
                ' Does the Group name matches your Shared Parameters file's group name?
                If sharedParameterGroup.Name = curParameterGroup Then
                    'Does the Parameter name matches your Shared Parameters file's parameter name?
                    Dim myDefinition As ExternalDefinition = CType(sharedParameterGroup.Definitions.Item(curParameter), ExternalDefinition)
                    ' A separate transaction is opened for each matching group, because Revit
                    ' accepts ParameterBindings changes only inside an open transaction.
                    Using transact As Transaction = New Transaction(doc)
                        transact.Start("Add Shared Parameter")
                        ' An instance binding attaches the parameter to every element instance of
                        ' the categories in the set, not to their types.
                        Dim myBinding As InstanceBinding = app.Create.NewInstanceBinding(myCategories)
                        ' The built-in group passed here decides where the parameter is listed in
                        ' the element properties.
                        doc.ParameterBindings.Insert(myDefinition, myBinding, BuiltInParameterGroup.PG_AREA_SCHEDULE_CALCULATIONS)
                        ' Without Commit, disposing the transaction at End Using would roll the
                        ' binding back.
                        transact.Commit()

                    End Using
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AddParameter")
        End Try
    End Sub

    Public Sub ChangeParameter(uiapp As UIApplication, id As ElementId)
        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = uidoc.Document
        Dim el As Element = doc.GetElement(id)

        Dim para As Parameter = el.Parameter(BuiltInParameter.ALL_MODEL_FAMILY_NAME)

        ' Modify instance parameter value
        Using tr As New Transaction(doc, "ChangeParameter")
            ' Set has its own Try inside the transaction, so a failed Set is reported and the
            ' transaction is still committed and closed.
            tr.Start("ChangeParameter")

            Try
                para.[Set](-5)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ChangeParameter")
            End Try

            tr.Commit()
            ' The dialog reads the value after Commit, so it shows what the document now holds.
            TaskDialog.Show("New Value", GetParameterValue(para))
        End Using

    End Sub

    Public Sub DelParameter(uiapp As UIApplication, id As ElementId)
        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = uidoc.Document
        ' The current shared parameter file is saved here and restored in Finally, so the
        ' application-wide setting is the same after this method whether it succeeds or fails.
        Dim curAppFile As String = app.SharedParametersFilename
        Dim curAppPath As String = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
        Dim myLocation As String = curAppPath & "\WelneviaParameters.txt"

        Try
            ' Open the project parameters and get the desired definiton from a group

            app.SharedParametersFilename = curParameterFile
            Dim sharedParameterFile As DefinitionFile = app.OpenSharedParameterFile
            Dim myGroups As DefinitionGroups = sharedParameterFile.Groups
            For Each sharedParameterGroup As DefinitionGroup In myGroups
                ' Does the Group name matches your Shared Parameters file's group name?
                If sharedParameterGroup.Name = curParameterGroup Then
                    'Does the Parameter name matches your Shared Parameters file's parameter name?
                    Using transact As New Transaction(doc)
                        ' Each matching group removes the binding of its curParameter definition
                        ' from the document in its own transaction.
                        transact.Start("Remove Shared Parameter")
                        Dim myDefinition As Definition = sharedParameterGroup.Definitions.Item(curParameter)
                        doc.ParameterBindings.Remove(myDefinition)
                        transact.Commit()


                    End Using
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "DelParameter")
        Finally
            app.SharedParametersFilename = curAppFile
        End Try
    End Sub

    Public Sub BindParameter(uiapp As UIApplication, id As ElementId)
        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = uidoc.Document
        Dim myCategory As Category = doc.Settings.Categories.Item(BuiltInCategory.OST_Walls)
        Dim myCategories As CategorySet = app.Create.NewCategorySet()
        ' Saved for the Finally block, which restores the application's shared parameter file
        ' after the fixed file has been read.
        Dim curAppFile As String = app.SharedParametersFilename
        Dim curAppPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
        Dim myLocation As String = curAppPath & "\WelneviaParameters.txt"
        Try
            myCategories.Insert(myCategory)
            ' Switches to the text file next to the add-in assembly; only a group named Group1 and
            ' its Parameter1 definition are looked up.
            app.SharedParametersFilename = myLocation

            Dim sharedParameterFile As DefinitionFile = app.OpenSharedParameterFile()
            Dim sharedParameterGroups As DefinitionGroups = sharedParameterFile.Groups

            ' Does the Group name matches your Shared Parameters file's group name?

            For Each sharedParameterGroup As DefinitionGroup In sharedParameterGroups
                If sharedParameterGroup.Name = "Group1" Then
                    Dim parameterDefinition As ExternalDefinition = sharedParameterGroup.Definitions.Item("Parameter1")
                    MsgBox("Binding")
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BindParameter")
        Finally
            app.SharedParametersFilename = curAppFile
        End Try

    End Sub

    Public Sub GetElementParameterInformation(document As Document, element As Element)
        ' get the information about all parameters in the current element
        Dim caption As String = "Show parameters in selected Element:"
        Dim description As New StringBuilder()

        ' Each parameter yields one line, name then value, and the dialog shows them all once the
        ' loop ends.
        For Each param As Parameter In element.Parameters
            ' show parameter information about every parameter
            description.AppendLine(GetParameterInformation(param, document))
        Next
        TaskDialog.Show("Revit", caption & vbCrLf & description.ToString())
    End Sub

    Private Function GetParameterInformation(para As Parameter, document As Document) As String
        ' use the ParameterType enumeration to return a String containing some information about the parameter
        Dim message As String = para.Definition.Name & vbTab

        ' The value is formatted by storage type; doubles go through AsValueString, so they appear
        ' in the document's display units rather than internal units.
        Select Case para.StorageType
            Case StorageType.Double

                ' display as Value String
                message += " : " & para.AsValueString()
            Case StorageType.ElementId
                ' use LookupParameterElement() and Element.Name to extract the information
                Dim id As ElementId = para.AsElementId()

                ' Non-negative ids are resolved to the element's name, while negative ids such as
                ' the invalid id -1 are printed as the number, giving " : -1".
                If id.IntegerValue >= 0 Then
                    message += " : " & document.GetElement(id).Name
                Else
                    message += " : " & id.IntegerValue.ToString()
                End If
            Case StorageType.Integer
                ' Yes/No parameters store an integer, so 0 prints False and any other value prints
                ' True; for example, 1 gives " : True".
                If ParameterType.YesNo = para.Definition.ParameterType Then
                    If para.AsInteger() = 0 Then

                        message += " : False"

                    Else
                        message += " : True"

                    End If
                Else
                    message += " : " & para.AsInteger().ToString()

                End If
                Exit Select
            Case StorageType.String
                message += " : " & para.AsString()
                Exit Select
            Case Else
                ' Any other storage type replaces the whole message, parameter name included, with
                ' a fixed text.
                message = "Unexposed parameter."
                Exit Select
        End Select
        Return message
    End Function

End Module
