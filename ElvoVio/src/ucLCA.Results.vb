' Builds and runs the results grid of ucLCA. PopulateResults rebuilds the columns of SfDataGrid3,
' sorts rows by absolute emissions, groups them by category, binds a fresh ResultCollection and
' may filter rows through ignore2dResults. Grid events then take over. SelectionChanged maps the
' selected rows back to material elements and stores lcaId. QueryImageCellStyle and ToolTipOpening
' turn quintile ranks and resource flags into icons, labels and tooltips, and DrawCell writes
' category totals into the group captions. Both toolbar handlers need the lcaId that
' SelectionChanged sets, so they do nothing until a row has been selected.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Syncfusion.Data
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Enums
Imports Syncfusion.WinForms.DataGrid.Events

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rebuilds the grid from scratch on every call. Any exception is shown in a message box titled
    ''' PopulateResults, so a failure partway leaves the grid with whatever setup had been applied
    ''' up to that point.
    ''' </summary>
    Public Sub PopulateResults()
        Try

            ' PopulateResults can run more than once. Without clearing, each call would add a
            ' second full set of columns, sorts and groups.
            Me.SfDataGrid3.Columns.Clear()
            Me.SfDataGrid3.SortColumnDescriptions.Clear()
            Me.SfDataGrid3.GroupColumnDescriptions.Clear()

            ' With auto-generation off, only the columns added below appear, in the order they are
            ' added, whatever other properties ResultInfo exposes.
            Me.SfDataGrid3.AutoGenerateColumns = False
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "Id", .HeaderText = "Id"})
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "Category", .HeaderText = "Category", .Width = 150.0, .AllowEditing = False, .AllowSorting = False})
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "Family", .HeaderText = "Family", .Width = 150.0, .AllowEditing = False, .AllowResizing = True})
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "Type", .HeaderText = "Type", .Width = 150.0, .AllowEditing = False, .AllowResizing = True})
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "Material", .HeaderText = "Material", .Width = 200.0, .AllowEditing = False, .AllowSorting = True, .AllowResizing = True})
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "Class", .HeaderText = "Class", .Width = 50.0, .AllowEditing = False})
            Me.SfDataGrid3.Columns.Add(New GridImageColumn() With {.MappingName = "MappedIcon", .HeaderText = "", .Width = 35.0, .AllowEditing = False})
            Me.SfDataGrid3.Columns.Add(New GridTextColumn() With {.MappingName = "MappedMaterial", .HeaderText = "Mapped", .Width = 150.0, .AllowEditing = False, .AllowResizing = True})
            Me.SfDataGrid3.Columns.Add(New GridNumericColumn() With {.MappingName = "ResultAbsolute", .HeaderText = "tons CO₂e", .AllowEditing = False})
            Me.SfDataGrid3.Columns.Add(New GridNumericColumn() With {.MappingName = "PercentOfTotal", .HeaderText = "% of total", .AllowEditing = False})
            ' Quintile columns hold a rank from 1 to 5. QueryImageCellStyle swaps the number for
            ' an icon and a label, so rank 1 shows as Very high and rank 5 as Very low.
            Me.SfDataGrid3.Columns.Add(New GridImageColumn() With {.MappingName = "AbsoluteShareQuintile", .HeaderText = "Impact quintile", .AllowEditing = False, .AllowSorting = True})
            Me.SfDataGrid3.Columns.Add(New GridNumericColumn() With {.MappingName = "ResultByVolume", .HeaderText = "kg CO₂e/m³", .AllowEditing = False})
            Me.SfDataGrid3.Columns.Add(New GridImageColumn() With {.MappingName = "IntensityQuintile", .HeaderText = "Intensity quintile", .AllowEditing = False, .AllowSorting = True})

            Me.SfDataGrid3.Columns.Add(New GridImageColumn() With {.MappingName = "Warning", .AllowEditing = False, .HeaderText = "Warning", .Width = 100, .AllowSorting = True, .AllowResizing = True})

            Me.SfDataGrid3.Columns.Add(New GridImageColumn() With {.MappingName = "UserClass", .AllowEditing = False, .HeaderText = "Classification", .Width = 100, .AllowSorting = True, .AllowResizing = True})

            ' Hidden columns stay bound. Category is still the group key below, and Family and
            ' Type follow the showfamilies and showtypes flags as they stand at this call, so
            ' changing those flags takes effect only on the next call.
            Me.SfDataGrid3.Columns("Id").Visible = False
            Me.SfDataGrid3.Columns("Category").Visible = False
            Me.SfDataGrid3.Columns("Family").Visible = showfamilies
            Me.SfDataGrid3.Columns("Type").Visible = showtypes
            Me.SfDataGrid3.Columns("Class").Visible = False

            With SfDataGrid3
                .SelectionMode = GridSelectionMode.Extended
                .ShowHeaderToolTip = True
                .ShowBusyIndicator = True
                .EditMode = EditMode.SingleClick
                .AutoSizeColumnsMode = AutoSizeColumnsMode.AllCells
                .ShowToolTip = True
                .ToolTipOption.ToolTipMode = ToolTipMode.Cell
                .AllowFiltering = False
                .AutoSizeColumnsMode = AutoSizeColumnsMode.AllCells
            End With

            ' Within each category group, rows start with the largest ResultAbsolute first.
            Me.SfDataGrid3.SortColumnDescriptions.Add(New SortColumnDescription() With {.ColumnName = "ResultAbsolute", .SortDirection = ListSortDirection.Descending})

            ' Groups by the hidden Category column. DrawCell later rewrites each group caption
            ' with that group's totals.
            Me.SfDataGrid3.GroupColumnDescriptions.Add(New GroupColumnDescription() With {.ColumnName = "Category"})

            ' A new ResultCollection is built on each call. The source is set to Nothing first, so
            ' the old binding is cleared before the new list is bound.
            Dim rs As New ResultCollection()
            Me.SfDataGrid3.DataSource = Nothing
            Me.SfDataGrid3.DataSource = rs.Results

            ' The filter is set on View, which belongs to the binding just made, so this step must
            ' come after DataSource is assigned. When ignore2d is false, no filter is set here.
            If ignore2d Then
                SfDataGrid3.View.Filter = New Predicate(Of Object)(AddressOf ignore2dResults)
                SfDataGrid3.View.RefreshFilter(False)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "PopulateResults")
        End Try
    End Sub
    ''' <summary>
    ''' Keeps a row when Thickness is above zero or Category is Railings. For example, Thickness 0.0
    ''' with Category Walls returns False and the row is hidden, while Thickness 0.0 with Category
    ''' Railings is kept. Any item that is not a ResultInfo is hidden as well.
    ''' </summary>
    Public Function ignore2dResults(ByVal o As Object) As Boolean
        Dim irs As ResultInfo = TryCast(o, ResultInfo)
        If irs IsNot Nothing AndAlso (irs.Thickness > 0.0 Or irs.Category = "Railings") Then
            Return True
        End If
        Return False
    End Function

    Private Sub SfDataGrid3_SelectionChanged(ByVal sender As Object, ByVal e As Syncfusion.WinForms.DataGrid.Events.SelectionChangedEventArgs) Handles SfDataGrid3.SelectionChanged
        ' The grid is taken from e.OriginalSender rather than from the sender parameter.
        Dim dataGrid As SfDataGrid = CType(e.OriginalSender, SfDataGrid)
        Dim selecteditems As ObservableCollection(Of Object) = dataGrid.SelectedItems
        ' lcaId comes from the current item alone, even when several rows are selected, and is
        ' blank with no selection. The profile buttons use it.
        Dim record As ResultInfo = dataGrid.SelectedItem
        Try
            lcaId = If(record?.ResourceId, "")
            ' selectedElements is replaced on every selection change, so clearing the selection
            ' leaves it empty.
            selectedElements = New System.Collections.Generic.List(Of Autodesk.Revit.DB.Element)
            ' Each selected row is matched against every material by both Name and Class, and the
            ' elements of every match are appended. The work therefore grows with rows times
            ' materials.
            For Each si As ResultInfo In selecteditems
                For Each mat As MaterialInfo In materials.Materials
                    If (mat.Name = si.Material) AndAlso (mat.Class = si.Class) Then
                        selectedElements.AddRange(mat.Elements)
                    End If
                Next
            Next
            ' Only a non-empty selection resets the isolate overrides and unchecks the isolate
            ' button. An empty selection leaves both unchanged.
            If selecteditems.Count > 0 Then
                resetIsolateOverrides()
                tsbIsolate.Checked = False
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs for each image cell as it is drawn. Each branch below sets the layout so the icon sits
    ''' before the cell text.
    ''' </summary>
    Private Sub SfDataGrid3_QueryImageCellStyle(ByVal sender As Object, ByVal e As Syncfusion.WinForms.DataGrid.Events.QueryImageCellStyleEventArgs) Handles SfDataGrid3.QueryImageCellStyle
        Dim record As ResultInfo = e.Record
        Try
            ' DisplayText arrives as the bound rank in text form. Any value outside 1 to 5,
            ' including an empty one, clears both the image and the text.
            If e.Column.MappingName = "AbsoluteShareQuintile" Or e.Column.MappingName = "IntensityQuintile" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText

                Select Case e.DisplayText

                    Case "1"
                        e.Image = ImageList1.Images.Item("veryhigh.ico")
                        e.DisplayText = "Very high"
                    Case "2"
                        e.Image = ImageList1.Images.Item("high.ico")
                        e.DisplayText = "High"
                    Case "3"
                        e.Image = ImageList1.Images.Item("average.ico")
                        e.DisplayText = "Average"
                    Case "4"
                        e.Image = ImageList1.Images.Item("low.ico")
                        e.DisplayText = "Low"
                    Case "5"
                        e.Image = ImageList1.Images.Item("verylow.ico")
                        e.DisplayText = "Very low"
                    Case Else
                        e.Image = Nothing
                        e.DisplayText = ""

                End Select
            End If

            If e.Column.MappingName = "MappedIcon" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText
                ' Finds the first resource whose KbobResourceId equals the row's ResourceId. When
                ' nothing matches, the cell gets no icon.
                Dim resInfo As ResourceInfo = ResourceCollection.FirstOrDefault(Function(r) r.KbobResourceId = record.ResourceId)
                If resInfo IsNot Nothing Then
                    ' The three tests exclude one another, so at most one icon is set. A
                    ' non-generic, non-construction resource gets no image. The combined icon
                    ' comes from ImageList1, the other two from ImageList2.
                    If resInfo.Environment = "generic" And resInfo.Construction = False Then
                        e.Image = ImageList2.Images.Item("generic.ico")
                    End If
                    If (resInfo.Construction = True) And resInfo.Environment <> "generic" Then
                        e.Image = ImageList2.Images.Item("structure.ico")
                    End If
                    If (resInfo.Construction = True And resInfo.Environment = "generic") Then
                        e.Image = ImageList1.Images.Item("genericstructure.ico")
                    End If

                End If



            End If

            If e.Column.MappingName = "Warning" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText

                ' The warning icon appears only when the Warning text is non-blank after trimming.
                If record.Warning.Trim <> "" Then
                    e.Image = ImageList2.Images.Item("warning.ico")
                End If


            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SfDataGrid3_ToolTipOpening(ByVal sender As Object, ByVal e As Syncfusion.WinForms.DataGrid.Events.ToolTipOpeningEventArgs) Handles SfDataGrid3.ToolTipOpening
        ' Two empty tooltip items are added on every opening. Only the MappedIcon branch below
        ' puts text in them.
        Dim toolTipItem1 As New Syncfusion.WinForms.Controls.ToolTipItem()
        Dim toolTipItem2 As New Syncfusion.WinForms.Controls.ToolTipItem()
        e.ToolTipInfo.Items.AddRange(New Syncfusion.WinForms.Controls.ToolTipItem() {toolTipItem1, toolTipItem2})
        Try
            e.ToolTipInfo.Items.Item(0).Style.Font = New Font("Segoe UI", 9)
            Dim record As ResultInfo = e.Record

            ' Resolves the grid row of this record. Text is added only when the event's row index
            ' matches it, so a stale or mismatched record gets no tooltip text.
            Dim rowindex As Int32 = DataGridIndexResolver.ResolveToRowIndex(SfDataGrid3.TableControl, record)


            If (e.Column.MappingName = "MappedIcon" AndAlso e.RowIndex = rowindex) Then
                Dim resInfo As ResourceInfo = ResourceCollection.FirstOrDefault(Function(r) r.KbobResourceId = record.ResourceId)
                If resInfo IsNot Nothing Then

                    ' Uses the same three-way test as the MappedIcon image, so each tooltip
                    ' matches the icon shown. A resource that is both construction and generic
                    ' gets two lines.
                    If resInfo.Environment = "generic" And resInfo.Construction = False Then
                        e.ToolTipInfo.Items.Item(0).Style.Font = New Font("Segoe UI", 9)
                        e.ToolTipInfo.Items.Item(0).Text = "This is a generic dataset"
                    End If
                    If (resInfo.Construction = True) And resInfo.Environment <> "generic" Then
                        e.ToolTipInfo.Items.Item(0).Style.Font = New Font("Segoe UI", 9)
                        e.ToolTipInfo.Items.Item(0).Text = "This is an assembly dataset"
                    End If
                    If (resInfo.Construction = True And resInfo.Environment = "generic") Then
                        e.ToolTipInfo.Items.Item(0).Style.Font = New Font("Segoe UI", 9)
                        e.ToolTipInfo.Items.Item(0).Text = "This is an assembly dataset"
                        e.ToolTipInfo.Items.Item(1).Style.Font = New Font("Segoe UI", 9)
                        e.ToolTipInfo.Items.Item(1).Text = "This is a generic dataset"
                    End If
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the caption text of group rows. Every other row type, and any caption with empty
    ''' text, is left as drawn.
    ''' </summary>
    Private Sub SfDataGrid3_DrawCell(ByVal sender As Object, ByVal e As Syncfusion.WinForms.DataGrid.Events.DrawCellEventArgs) Handles SfDataGrid3.DrawCell
        Try
            'Here we will summarize the given row for the content in second column and tag
            If (e.DataRow.RowType <> RowType.CaptionCoveredRow) OrElse String.IsNullOrEmpty(e.DisplayText) Then
                Return
            End If

            Dim Emissions As Double = 0.0
            Dim Percentages As Double = 0.0
            Dim content As String = String.Empty
            Dim record As Group = TryCast(e.DataRow.RowData, Group)

            If record IsNot Nothing Then
                If record.Records IsNot Nothing Then
                    ' Totals come from the group's records. For example, rows of 1.234 and 2.5
                    ' tons at 10.1% and 20.25% give Category : Walls - 2 Items | tons CO₂e : 3.73
                    ' | % of total : 30.35.
                    For Each recEntry As RecordEntry In record.Records
                        Dim ri As ResultInfo = recEntry.Data
                        Emissions += ri.ResultAbsolute
                        Percentages += ri.PercentOfTotal
                    Next
                    'Compute the content that appears in second column
                    content = "Category : " & record.Key.ToString() & " - " & record.Records.Count & " Items  |  tons CO₂e : " & Math.Round(Emissions, 2) & "  |  % of total : " & Math.Round(Percentages, 2)
                End If
                ' When the group has no Records, the caption is set to an empty string.
                e.DisplayText = content

            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing while lcaId is blank, that is, until SelectionChanged has taken it from a
    ''' current row.
    ''' </summary>
    Private Sub tsbLCAProfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbLCAProfile.Click
        Try
            If lcaId.Trim <> "" Then

                Dim user As New Seltator.User

                Try
                    ' Errors from Load are ignored. A failed load then usually ends at the token
                    ' check that follows.
                    user.Load()
                Catch ex As Exception
                Finally

                End Try
                ' Stops with a login prompt when there is no token or when its expiry is not later
                ' than the current time.
                If String.IsNullOrEmpty(user.Token) OrElse user.ExpiredDateTime <= DateTime.Now Then
                    MessageBox.Show("Please login first to get results from the server", "Server roundtrip", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                Dim apiInterface As New Seltator.Interface
                ' pluginVersion sends the add-in version with the request. A Nothing result opens no
                ' form.
                Dim result As String = apiInterface.TestLcaProfile(lcaId, pluginVersion)

                If result IsNot Nothing Then
                    ' lcaUrl is set before the LCAProfile form is created and shown.
                    lcaUrl = result
                    Dim frmLCAProfile As New LCAProfile
                    frmLCAProfile.Show()
                End If


            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "LCAProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as tsbLCAProfile_Click: the same lcaId check, the same login check,
    ''' the same TestLcaProfile call and the same LCAProfile form.
    ''' </summary>
    Private Sub tsbLCAProfileResults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbLCAProfileResults.Click
        Try
            If lcaId.Trim <> "" Then

                Dim user As New Seltator.User

                Try
                    user.Load()
                Catch ex As Exception
                Finally

                End Try
                If String.IsNullOrEmpty(user.Token) OrElse user.ExpiredDateTime <= DateTime.Now Then
                    MessageBox.Show("Please login first to get results from the server", "Server roundtrip", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                Dim apiInterface As New Seltator.Interface
                Dim result As String = apiInterface.TestLcaProfile(lcaId, pluginVersion)

                If result IsNot Nothing Then
                    lcaUrl = result
                    Dim frmLCAProfile As New LCAProfile
                    frmLCAProfile.Show()
                End If


            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "LCAProfile")
        End Try
    End Sub

End Class
