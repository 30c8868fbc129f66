' Loads the project's materials into the second grid and drives that grid's cell content,
' tooltips, selection and clicks. CollectMaterials sets intEventFunction to 3, raises ExEvent, and
' rebinds the grid to a fresh MaterialCollection only when intEventExecuted is True. It then
' rebuilds read-only unbound columns from revitFields and revitFields2. The grid calls back into
' the other handlers: QueryUnboundColumnInfo fills those columns from each record's parameters,
' QueryImageCellStyle sets icons and the "Not mapped" warning, and ToolTipOpening builds quantity
' and dataset tooltips. Selection and clicks write the shared fields lcaId, lcaName,
' selectedElements and curMaterialInfo, and a click on a Map cell opens a Mappings form.
Imports System.Collections.ObjectModel
Imports Autodesk.Revit.UI
Imports NPOI.SS.UserModel
Imports Syncfusion.Data
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.DataGrid.Enums
Imports Syncfusion.WinForms.DataGrid.Events
Imports Syncfusion.WinForms.GridCommon.ScrollAxis

Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Replaces materials with an empty collection before raising the event. intEventExecuted is
    ''' read right after Raise, and when it is False nothing in the grid changes, so the grid keeps
    ''' its previous source. Any exception in these steps is shown in a message box.
    ''' </summary>
    Public Sub CollectMaterials()
        materials = New MaterialCollection
        Try
            intEventFunction = 3
            ExEvent.Raise()
            If intEventExecuted Then
                SfDataGrid2.DataSource = Nothing   'refresh datasource of grid
                SfDataGrid2.DataSource = materials.Materials

                ' unbounds holds every column this method added, so the next call removes exactly
                ' those and leaves the bound columns alone. On the first call it is only created,
                ' because there is nothing to remove yet.
                If unbounds IsNot Nothing Then
                    If unbounds.Count > 0 Then
                        For Each col In unbounds   'get rid of old columns
                            SfDataGrid2.Columns.Remove(col)
                        Next
                    End If
                Else
                    unbounds = New List(Of GridColumn)
                End If

                ' Columns are appended in order, revitFields first and then revitFields2. They are
                ' not editable, and their cell values come from QueryUnboundColumnInfo, matched by
                ' MappingName.
                If revitFields IsNot Nothing Then   'these can differ from the actual materials datasource
                    If revitFields.Count > 0 Then
                        For Each field In revitFields   'create new columns
                            Dim unbound As New GridUnboundColumn
                            unbound.MappingName = field
                            unbound.AllowEditing = False
                            unbound.HeaderText = field
                            unbound.AllowResizing = True
                            SfDataGrid2.Columns.Add(unbound)
                            unbounds.Add(unbound)
                        Next
                    End If
                End If

                If revitFields2 IsNot Nothing Then   'these can differ from the actual materials datasource
                    If revitFields2.Count > 0 Then
                        For Each field In revitFields2   'create new columns
                            Dim unbound As New GridUnboundColumn
                            unbound.MappingName = field
                            unbound.AllowEditing = False
                            unbound.HeaderText = field
                            unbound.AllowResizing = True
                            SfDataGrid2.Columns.Add(unbound)
                            unbounds.Add(unbound)
                        Next
                    End If
                End If

                ' The filter is installed after rebinding so that it acts on the view of the new
                ' data source. RefreshFilter(False) applies it to the rows already loaded.
                If ignore2d Then
                    SfDataGrid2.View.Filter = AddressOf ignore2dFilter
                    SfDataGrid2.View.RefreshFilter(False)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' For QueryData requests, the column's MappingName is matched against both field lists, and
    ''' the value is read from Parameters or Parameters2 under that name. If a name is in both
    ''' lists, the Parameters2 value wins because it is assigned last. If either list is Nothing,
    ''' the outer Catch swallows the error and the cell stays empty.
    ''' </summary>
    Private Sub sfDataGrid2_QueryUnboundColumnInfo(sender As Object, e As QueryUnboundColumnInfoArgs) Handles SfDataGrid2.QueryUnboundColumnInfo
        Dim material As MaterialInfo = e.Record
        Try
            If e.UnboundAction = UnboundActions.QueryData Then
                For Each field In revitFields
                    If field = e.Column.MappingName Then
                        Try
                            e.Value = material.Parameters(field).ToString
                        Catch ex As Exception
                            ' Any failure reading the parameter, such as an absent entry or a null
                            ' value, shows as an empty cell instead of an error.
                            e.Value = ""
                        End Try
                    End If
                Next
                For Each field In revitFields2
                    If field = e.Column.MappingName Then
                        Try
                            e.Value = material.Parameters2(field).ToString
                        Catch ex As Exception
                            e.Value = ""
                        End Try
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses the image for each cell by the column's MappingName. Every branch draws the image
    ''' before the text, without scaling. Any exception leaves the cell unstyled.
    ''' </summary>
    Private Sub SfDataGrid2_QueryImageCellStyle(sender As Object, e As Events.QueryImageCellStyleEventArgs) Handles SfDataGrid2.QueryImageCellStyle
        Dim material As MaterialInfo = e.Record
        Try
            If e.Column.MappingName = "Map" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText
                e.Image = ImageList2.Images.Item("search.ico")
            End If
            If e.Column.MappingName = "Count" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText
                e.Image = ImageList2.Images.Item("infosign.ico")   'material
            End If

            If e.Column.MappingName = "Icon" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText
                ' Only composite materials get an icon in this column; all other rows stay blank.
                If material.Composite Then
                    e.Image = ImageList2.Images.Item("structure.ico")
                End If
            End If

            If e.Column.MappingName = "MappedIcon" Then
                e.ImageLayout = ImageLayout.None
                e.TextImageRelation = TextImageRelation.ImageBeforeText
                ' Looks up the mapped dataset by ResourceId. The three checks below pick one icon
                ' per combination: generic and not construction gives generic.ico, construction
                ' and not generic gives structure.ico, and construction and generic gives
                ' genericstructure.ico. Note that the last icon comes from ImageList1, not
                ' ImageList2. A dataset that is neither generic nor construction gets no icon, and
                ' so does a ResourceId with no match.
                Dim resource As ResourceInfo = ResourceCollection.FirstOrDefault(Function(x) x.Id = material.ResourceId)

                If resource IsNot Nothing Then

                    If resource.Environment = "generic" And resource.Construction = False Then
                        e.Image = ImageList2.Images.Item("generic.ico")
                    End If
                    If resource.Construction = True And resource.Environment <> "generic" Then
                        e.Image = ImageList2.Images.Item("structure.ico")
                    End If
                    If resource.Construction = True And resource.Environment = "generic" Then
                        e.Image = ImageList1.Images.Item("genericstructure.ico")
                    End If
                End If
            End If

            If e.Column.MappingName = "Mapped" Then
                ' A row counts as unmapped if any one of three tests holds: Mapped is False,
                ' MappedMaterial is empty, or MappedMaterial is "none". In that case the warning
                ' icon and text replace the cell value. Mapped rows have their text blanked, so
                ' the cell shows nothing.
                If material.Mapped = False Or material.MappedMaterial = "" Or material.MappedMaterial = "none" Then
                    e.DisplayText = "Not mapped"
                    e.ImageLayout = ImageLayout.None
                    e.TextImageRelation = TextImageRelation.ImageBeforeText
                    e.Image = ImageList2.Images.Item("warning.ico")   'warning
                Else
                    e.DisplayText = ""
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SfDataGrid2_ToolTipOpening(sender As Object, e As Events.ToolTipOpeningEventArgs) Handles SfDataGrid2.ToolTipOpening
        Dim toolTipItem1 As New Syncfusion.WinForms.Controls.ToolTipItem()
        Dim toolTipItem2 As New Syncfusion.WinForms.Controls.ToolTipItem()
        Dim pieces As Boolean = False
        Dim quant As Double
        Dim count As Integer
        Dim typeStr As String = ""
        Try
            ' Two items are added up front: the first holds the heading and the second holds the
            ' value.
            e.ToolTipInfo.Items.AddRange(New Syncfusion.WinForms.Controls.ToolTipItem() {toolTipItem1, toolTipItem2})
            Dim material As MaterialInfo = e.Record
            ' The tooltip text below is filled only when the hovered row is this record's own row.
            Dim recordRowIndex As Integer = DataGridIndexResolver.ResolveToRowIndex(SfDataGrid2.TableControl, material)
            ' Any value other than "Metric" selects the imperial properties and unit labels. A
            ' "Pieces" unit uses Count instead of a measured quantity, in either system.
            If selectedUnits = "Metric" Then
                Select Case material.Unit
                    Case "Volume"
                        quant = material.Volume
                        typeStr = " m3"
                    Case "Area"
                        quant = material.Area
                        typeStr = " m2"
                    Case "Length"
                        quant = material.Length
                        typeStr = " m"
                    Case "Pieces"
                        pieces = True
                        count = material.Count
                        If count = 1 Then
                            typeStr = " piece"
                        Else
                            typeStr = " pieces"
                        End If
                End Select
            Else
                Select Case material.Unit
                    Case "Volume"
                        quant = material.VolumeCuFt
                        typeStr = " cu ft"
                    Case "Area"
                        quant = material.AreaSqFt
                        typeStr = " sq ft"
                    Case "Length"
                        quant = material.LengthFt
                        typeStr = " ft"
                    Case "Pieces"
                        pieces = True
                        count = material.Count
                        If count = 1 Then
                            typeStr = " piece"
                        Else
                            typeStr = " pieces"
                        End If
                End Select
            End If

            e.ToolTipInfo.Items(0).Style.Font = New Font("Segoe UI", 9)
            If e.Column.MappingName = "Count" Then
                If e.RowIndex = recordRowIndex Then
                    e.ToolTipInfo.Items(0).Text = "Total quantity:"
                    If pieces = False Then
                        ' typeStr already starts with a space and another space is added here. For
                        ' example, a metric volume of 12.5 shows as "12.500  m3", with three
                        ' decimals and two spaces before the unit.
                        e.ToolTipInfo.Items(1).Text = FormatNumber(CDbl(quant.ToString), 3) + " " + typeStr
                    Else
                        ' For example, a Count of 1 gives "1  piece" and a Count of 3 gives "3
                        ' pieces".
                        e.ToolTipInfo.Items(1).Text = count.ToString + " " + typeStr
                    End If
                    e.ToolTipInfo.Items(0).Style.Font = New Font("Segoe UI", 9)
                    e.ToolTipInfo.Items(1).Style.Font = New Font("Segoe UI", 9)
                    pieces = False
                End If
            End If

            If e.Column.MappingName = "MappedIcon" Then
                If e.RowIndex = recordRowIndex Then
                    Dim resource As ResourceInfo = ResourceCollection.FirstOrDefault(Function(x) x.Id = material.ResourceId)
                    If resource IsNot Nothing Then
                        If resource.Environment = "generic" And resource.Construction = False Then
                            e.ToolTipInfo.Items(0).Style.Font = New Font("Segoe UI", 9)
                            e.ToolTipInfo.Items(0).Text = "This is a generic dataset"
                        End If
                        If resource.Construction = True And resource.Environment <> "generic" Then
                            e.ToolTipInfo.Items(0).Style.Font = New Font("Segoe UI", 9)
                            e.ToolTipInfo.Items(0).Text = "This is an assembly dataset"
                        End If
                        ' A dataset that is both construction and generic fills both lines, one
                        ' for each trait.
                        If resource.Construction = True And resource.Environment = "generic" Then
                            e.ToolTipInfo.Items(0).Style.Font = New Font("Segoe UI", 9)
                            e.ToolTipInfo.Items(0).Text = "This is an assembly dataset"
                            e.ToolTipInfo.Items(1).Style.Font = New Font("Segoe UI", 9)
                            e.ToolTipInfo.Items(1).Text = "This is a generic dataset"
                        End If
                    End If
                End If
            End If

            ' Tooltips are cancelled on every column outside this list and revitFields. Columns
            ' built from revitFields2 are not in the list, so they never show a tooltip.
            If e.Column.MappingName <> "Count" AndAlso e.Column.MappingName <> "Name" AndAlso e.Column.MappingName <> "Family" AndAlso e.Column.MappingName <> "Type" AndAlso
               e.Column.MappingName <> "ResourceId" AndAlso e.Column.MappingName <> "Mapped" AndAlso e.Column.MappingName <> "MappedMaterial" AndAlso e.Column.MappingName <> "MappedIcon" AndAlso
               Not revitFields.Contains(e.Column.MappingName) Then
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds selectedElements from the Elements of every selected material, in selection order.
    ''' </summary>
    Private Sub SfDataGrid2_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles SfDataGrid2.SelectionChanged
        Dim grid As SfDataGrid = CType(e.OriginalSender, SfDataGrid)
        Dim selection As ObservableCollection(Of Object) = grid.SelectedItems
        ' When the selection is cleared SelectedItem is Nothing, and the mapping id and name are blank.
        Dim material As MaterialInfo = grid.SelectedItem
        Try
            lcaId = If(material?.ResourceId, "")
            lcaName = If(material?.MappedMaterial, "")

            selectedElements = New List(Of Autodesk.Revit.DB.Element)
            For Each item As MaterialInfo In selection
                selectedElements.AddRange(item.Elements)
            Next

            ' A non-empty selection clears any isolation overrides and unchecks the isolate
            ' button, so the button state matches the model view.
            If selection.Count > 0 Then
                resetIsolateOverrides()
                tsbIsolateMaterials.Checked = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every click switches the grid to single selection. curMaterialInfo becomes Nothing when the
    ''' clicked row holds no MaterialInfo.
    ''' </summary>
    Private Sub SfDataGrid2_CellClick(sender As Object, e As CellClickEventArgs) Handles SfDataGrid2.CellClick
        SfDataGrid2.SelectionMode = Enums.GridSelectionMode.Single
        curMaterialInfo = TryCast(e.DataRow.RowData, MaterialInfo)
        Try
            ' Row index 0 is excluded so that clicks on the header do not open the form.
            If e.DataColumn.GridColumn.MappingName = "Map" AndAlso e.DataRow.RowIndex > 0 AndAlso curMaterialInfo IsNot Nothing Then
                Dim c As RowColumnIndex = SfDataGrid2.TableControl.PointToCellRowColumnIndex(e.MouseEventArgs.Location, False)
                Dim p As Point = SfDataGrid2.TableControl.GetCellRectangle(c.RowIndex, c.ColumnIndex, False).Location
                Dim mappingsForm As New Mappings
                ' My.Computer.Screen is the primary screen. If fewer than 800 pixels remain to the
                ' right of the cell, the form is moved 800 pixels left. For example, with a screen
                ' width of 1920 and the cell at screen X 1500, the gap is 420, so the form opens
                ' at X 700.
                If My.Computer.Screen.Bounds.Size.Width - SfDataGrid2.PointToScreen(p).X < 800 Then
                    p = New Point(p.X - 800, p.Y)
                End If
                mappingsForm.StartPosition = FormStartPosition.Manual
                mappingsForm.Location = SfDataGrid2.PointToScreen(p)
                mappingsForm.Show()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
