' Part of a Windows Forms user control that charts per-material embodied carbon results, handles
' the login toolbar, and loads and saves category defaults and INI settings. The chart methods
' read the class's results, add one column per positive result in descending order and colour each
' column by its quintile, while the axis label handler trims what the rank labels show.
' Credentials move from the property grid into user settings, with the password encrypted, and the
' login button reads them back from there. Scope defaults go to and from an XML file in
' scopeCollection, which PopulateDefaults binds to a grid, and INI sections are loaded into and
' saved from iniCollection.
Imports OneClickLCAAPI
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.Text

Imports System.Collections.Specialized
Imports Syncfusion.WinForms.DataGrid
Imports Syncfusion.WinForms.ListView


Partial Public Class ucLCA
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Builds a URL query string, e.g. keys a="1" and b="x y" give "?a=1&amp;b=x%20y", with each
    ''' value of a multi-valued key becoming its own pair. An empty collection gives just "?".
    ''' </summary>
    Public Shared Function ToQueryString(ByVal nvc As NameValueCollection) As String
        Dim b As StringBuilder = New StringBuilder("?")
        ' Tracks whether a pair has been written yet, so "&" goes only between pairs and never
        ' right after "?".
        Dim first As Boolean = True

        Try
            For Each key As String In nvc.AllKeys
                For Each value As String In nvc.GetValues(key)
                    If (Not first) Then
                        b.Append("&")
                    End If
                    b.AppendFormat("{0}={1}", Uri.EscapeDataString(key), Uri.EscapeDataString(value))
                    first = False
                Next value
            Next key
            Return b.ToString()


        Catch ex As Exception
            ' Any exception, such as Uri.EscapeDataString getting a null key or value, gives an
            ' empty string rather than a partly built query.
            Return ""
        End Try
    End Function

    Private Sub tsbPopulateChart_Click(sender As Object, e As EventArgs) Handles tsbPopulateChart.Click
        PopulateChart()
    End Sub
    ''' <summary>
    ''' Rebuilds the column chart from scratch on each call, so repeated clicks replace the series
    ''' rather than adding to it.
    ''' </summary>
    Sub PopulateChart()
        Dim i = 0
        Try
            Graphics.Skins = Syncfusion.Windows.Forms.Chart.Skins.Office2016Black

            ' Clearing first keeps earlier series from stacking up with the new one.
            Graphics.Series.Clear()

            Dim series1 = New Syncfusion.Windows.Forms.Chart.ChartSeries("Embodied carbon tons CO2e ", Syncfusion.Windows.Forms.Chart.ChartSeriesType.Column)

            Graphics.PrimaryXAxis.LabelAlignment = StringAlignment.Near
            Graphics.PrimaryXAxis.LabelRotate = True
            ' Vertical labels leave room for the long "rank.material" categories built below.
            Graphics.PrimaryXAxis.LabelRotateAngle = -90

            ' Sorting descending here is what gives the largest result rank 1.
            Dim orderedResultInfo As New ObservableCollection(Of ResultInfo)(results.Results.OrderByDescending(Function(s) s.ResultAbsolute))

            Dim rank = 1
            For Each row In orderedResultInfo
                ' The rank prefix, e.g. "3.Concrete", keeps categories unique even when two rows
                ' share a material name; the axis label handler strips it again for display.
                Dim cat = rank.ToString + "." + row.Material
                Dim value As Double = row.ResultAbsolute

                ' Results at or below zero are skipped. That means i and rank advance only for
                ' plotted points, which keeps Styles(i) aligned with the point just added.
                If (value > 0) Then

                    series1.Points.Add(cat, value)
                    ' These settings apply to the series as a whole, so setting them again on each
                    ' pass gives the same result as setting them once.
                    series1.Style.DisplayText = True
                    series1.Style.TextOrientation = Syncfusion.Windows.Forms.Chart.ChartTextOrientation.UpLeft
                    series1.Style.TextOffset = 10.0

                    ' Quintiles 1 to 5 each get their own fill for point i. Any other value leaves
                    ' the point with the series' default style.
                    Select Case row.AbsoluteShareQuintile
                        Case 1
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(217, 61, 0))
                        Case 2
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(254, 176, 5))
                        Case 3
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(213, 247, 7))
                        Case 4
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(118, 205, 2))
                        Case 5
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(51, 168, 0))
                    End Select
                    i = i + 1
                    rank = rank + 1

                End If
            Next
            ' The sort settings are applied after the series is added; since points were already
            ' added largest first, sorting by Y descending keeps that order.
            Graphics.Series.Add(series1)
            series1.SortBy = Syncfusion.Windows.Forms.Chart.ChartSeriesSortingType.Y
            series1.SortOrder = Syncfusion.Windows.Forms.Chart.ChartSeriesSortingOrder.Descending

        Catch ex As Exception
            ' Any failure shows a message box, and the chart keeps whatever was added to it before
            ' the error.
            MessageBox.Show(ex.Message, "PopulateChart")
        End Try

    End Sub

    ''' <summary>
    ''' Formats horizontal-axis labels only. It removes a one- or two-digit rank prefix and shortens
    ''' long names, so only the displayed text changes, not the category.
    ''' </summary>
    Private Sub Graphics_ChartFormatAxisLabel(sender As Object, e As Syncfusion.Windows.Forms.Chart.ChartFormatAxisLabelEventArgs) Handles Graphics.ChartFormatAxisLabel
        Try
            If e.AxisOrientation = Syncfusion.Windows.Forms.Chart.ChartOrientation.Horizontal Then
                Dim s = e.Label
                ' A single-digit rank, e.g. "3.Concrete", has its dot at position 2 and becomes
                ' "Concrete".
                If Mid(s, 2, 1) = "." Then
                    s = Mid(s, 3)
                End If
                ' A two-digit rank, e.g. "12.Steel", has its dot at position 3 and becomes
                ' "Steel". Labels from PopulateChart2 such as "07" have no dot and pass through
                ' unchanged.
                If Mid(s, 3, 1) = "." Then
                    s = Mid(s, 4)
                End If
                ' Names longer than 20 characters are cut to the first 20 plus "..", so a
                ' 25-character name shows as 22 characters.
                If s.Length > 20 Then
                    e.Label = Mid(s, 1, 20) + ".."
                    ' Handled is set on both branches so the chart uses the edited label.
                    e.Handled = True
                Else
                    e.Label = s
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Variant of PopulateChart that labels columns with zero-padded rank numbers only, leaving
    ''' material names off the axis.
    ''' </summary>
    Sub PopulateChart2()
        Dim i = 0
        Dim rankLabel As String = ""
        Try
            Graphics.Skins = Syncfusion.Windows.Forms.Chart.Skins.Office2016Black
            Graphics.Series.Clear()
            Dim series1 = New Syncfusion.Windows.Forms.Chart.ChartSeries("Embodied carbon tons CO2e ", Syncfusion.Windows.Forms.Chart.ChartSeriesType.Column)
            Graphics.PrimaryXAxis.LabelAlignment = StringAlignment.Near
            Graphics.PrimaryXAxis.LabelRotate = True
            ' A shallower angle than PopulateChart, plus hiding partial labels and rotating labels
            ' that overlap, keeps the short rank labels readable.
            Graphics.PrimaryXAxis.LabelRotateAngle = -30
            Graphics.PrimaryXAxis.HidePartialLabels = True
            Graphics.PrimaryXAxis.LabelIntersectAction = Syncfusion.Windows.Forms.Chart.ChartLabelIntersectAction.Rotate

            For Each row In results.Results.OrderByDescending(Function(s) s.ResultAbsolute)
                Dim value As Double = row.ResultAbsolute
                If (value > 0) Then
                    ' Ranks 1 to 9 get a leading zero ("01" to "09"), so the labels have even
                    ' widths up to rank 99. From rank 10 onward the number is used as is.
                    If i < 9 Then
                        rankLabel = "0" + (i + 1).ToString
                    Else
                        rankLabel = (i + 1).ToString
                    End If
                    ' As in PopulateChart, i advances only for plotted points, so the label rank
                    ' and Styles(i) both match the point just added.
                    series1.Points.Add(rankLabel, value)
                    series1.Style.TextOffset = 10.0
                    series1.SmartLabels = True

                    Select Case row.AbsoluteShareQuintile
                        Case 1
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(217, 61, 0))
                            ' Only quintile 1 also gets a per-point text offset; the other
                            ' quintiles rely on the series-wide offset.
                            series1.Styles(i).TextOffset = 10.0
                        Case 2
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(254, 176, 5))
                        Case 3
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(213, 247, 7))
                        Case 4
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(118, 205, 2))
                        Case 5
                            series1.Styles(i).Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(51, 168, 0))
                    End Select
                    i = i + 1
                End If
            Next
            Graphics.Series.Add(series1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "PopulateChart")
        End Try
    End Sub


    ''' <summary>
    ''' Fills the login property grid from saved settings; the password is decrypted through
    ''' StoredPassword, so the grid shows it as plain text.
    ''' </summary>
    Sub PopulateLogin()
        PropertyGridLogin.PropertySort = PropertySort.NoSort

        ' A new Login object is created on each call and becomes the object that
        ' PropertyValueChanged reads from.
        LoginInfo = New Login

        LoginInfo.UserName = My.Settings.username
        LoginInfo.Password = StoredPassword()

        PropertyGridLogin.SelectedObject = LoginInfo
        ' The login button is disabled only when both fields are blank. One non-blank field is
        ' enough to enable it, the same rule PropertyValueChanged applies.
        If LoginInfo.UserName.Trim = "" And LoginInfo.Password.Trim = "" Then
            tsbLogin.Enabled = False
        Else
            tsbLogin.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Runs after each grid edit. It updates the button state, copies the credentials to the class
    ''' fields, and saves them at once, so tsbLogin_Click reads the latest values from settings.
    ''' </summary>
    Private Sub PropertyGridLogin_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PropertyGridLogin.PropertyValueChanged
        If LoginInfo.UserName.Trim <> "" Or LoginInfo.Password.Trim <> "" Then
            tsbLogin.Enabled = True
        Else
            tsbLogin.Enabled = False
        End If

        username = LoginInfo.UserName
        password = LoginInfo.Password
        'Save settings; the password is stored encrypted for the current user
        My.Settings.username = username
        ' DPAPI output is binary, so it is Base64-encoded to fit in a string setting. CurrentUser
        ' scope means only this Windows user can decrypt it.
        My.Settings.password = Convert.ToBase64String(System.Security.Cryptography.ProtectedData.Protect(Encoding.UTF8.GetBytes(password), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Decrypts the stored password. An empty setting, or one that is not an encrypted value of
    ''' this user, gives "".
    ''' </summary>
    Private Shared Function StoredPassword() As String
        Try
            ' Reverses the encoding in PropertyValueChanged: Base64 decode, unprotect, then UTF-8
            ' decode.
            Return Encoding.UTF8.GetString(System.Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(My.Settings.password), Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The button text doubles as the login state: "Login" means logged out, and any other text
    ''' sends the click down the logout branch.
    ''' </summary>
    Private Sub tsbLogin_Click(sender As Object, e As EventArgs) Handles tsbLogin.Click
        Dim apiInterface As New Seltator.Interface

        Try
            ' Credentials are read back from settings rather than from the grid, so they must have
            ' been saved by PropertyValueChanged first.
            username = My.Settings.username
            password = StoredPassword()

            If tsbLogin.Text = "Login" Then
                Dim user As Seltator.User = apiInterface.ApiLogin(username, password)
                ' A Nothing user is treated as a rejected login.
                If user Is Nothing Then
                    MessageBox.Show("Wrong username or password", "Login", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    tsbLogin.Text = "Login"
                    tslLogged.Text = ""
                    Exit Sub
                Else
                    ' On success the button flips to "Logout" and the status label shows the user
                    ' name until the next click logs out.
                    tsbLogin.Text = "Logout"
                    tslLogged.Text = username
                    Exit Sub
                End If
            Else
                apiInterface.ApiLogout()
                tsbLogin.Text = "Login"
                tslLogged.Text = ""
            End If
        Catch ex As Exception
            ' An exception from the API leaves the button text and status label unchanged.
            MessageBox.Show(ex.Message, "Login")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for loading scope defaults. DeserializeDefaults reports its own failures, so
    ''' this handler sees only errors raised outside that routine.
    ''' </summary>
    Sub ReadDefaults()
        Try
            DeserializeDefaults()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Deserialize")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the whole scopeCollection to xmlPath as XML. The StreamWriter replaces any existing
    ''' file, and Using closes it even if serialization throws.
    ''' </summary>
    Sub SerializeDefaults()
        Try

            Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of ScopeInfo)))
            ' To write to a file, create a StreamWriter object.  
            Using myWriter As StreamWriter = New StreamWriter(xmlPath)
                mySerializer.Serialize(myWriter, scopeCollection)
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Serialize")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces scopeCollection with a new instance read from xmlPath. Grids bound to the old
    ''' instance do not see it until PopulateDefaults rebinds.
    ''' </summary>
    Sub DeserializeDefaults()
        Try

            Dim mySerializer As XmlSerializer = New XmlSerializer(GetType(ObservableCollection(Of ScopeInfo)))

            Using myReader As StreamReader = New StreamReader(xmlPath)

                ' On a missing or malformed file the exception skips this assignment, so
                ' scopeCollection keeps its previous contents.
                scopeCollection = CType(mySerializer.Deserialize(myReader), ObservableCollection(Of ScopeInfo))
            End Using

        Catch ex As Exception
            TaskDialog.Show("Deserialize", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Binds scopeCollection to SfDataGrid5, with columns defined by hand. It should run after
    ''' DeserializeDefaults so the grid shows the loaded defaults.
    ''' </summary>
    Sub PopulateDefaults()

        ' An empty collection gets one Walls row, so the grid always has at least one row to show.
        If scopeCollection.Count = 0 Then
            scopeCollection.Add(New ScopeInfo("Walls", "Volume", True, True, False, False))

        End If


        Try

            'add units group 
            Dim UnitsInfo As New ObservableCollection(Of UnitInfo)

            ' These four names match the unit names ReadIniSettings produces, so the combo values
            ' line up with stored units.
            UnitsInfo.Add(New UnitInfo("Volume"))
            UnitsInfo.Add(New UnitInfo("Area"))
            UnitsInfo.Add(New UnitInfo("Length"))
            UnitsInfo.Add(New UnitInfo("Pieces"))

            ' Columns are defined by hand. Each MappingName must match a ScopeInfo property, or
            ' that column shows no data.
            SfDataGrid5.AutoGenerateColumns = False
            ' Clearing first lets this method run again without adding duplicate columns.
            SfDataGrid5.Columns.Clear()
            With SfDataGrid5.Columns
                .Add(New GridTextColumn() With {
                    .MappingName = "Category",
                    .HeaderText = "Category",
                    .MinimumWidth = 200,
                    .AllowEditing = False
                    })

                ' A drop-down list limits Unit to the four entries in UnitsInfo, both shown and
                ' stored through their UnitItem member.
                .Add(New GridComboBoxColumn() With {
                    .MappingName = "Unit",
                    .HeaderText = "Unit",
                    .DisplayMember = "UnitItem",
                    .ValueMember = "UnitItem",
                    .DropDownStyle = Syncfusion.WinForms.ListView.Enums.DropDownStyle.DropDownList,
                    .DataSource = UnitsInfo,
                    .Width = 100
                    })


                .Add(New GridCheckBoxColumn() With {
                        .MappingName = "Split",
                        .HeaderText = "Split",
                        .AllowEditing = True,
                        .Width = 50
                        })
                .Add(New GridCheckBoxColumn() With {
                        .MappingName = "Enclosure",
                        .HeaderText = "Building structure" + vbCrLf + "and enclosure",
                        .AllowEditing = True,
                        .Width = 120
                        })

                .Add(New GridCheckBoxColumn() With {
                           .MappingName = "Completing",
                           .HeaderText = "Completing" + vbCrLf + "materials",
                           .AllowEditing = True,
                           .Width = 100
                           })
                .Add(New GridCheckBoxColumn() With {
                           .MappingName = "Systems",
                           .HeaderText = "Building" + vbCrLf + "systems",
                           .AllowEditing = True,
                           .Width = 100
                           })

                SfDataGrid5.Columns("Category").Visible = True


                With SfDataGrid5
                    .SelectionMode = Syncfusion.WinForms.DataGrid.Enums.GridSelectionMode.Single
                    .AutoSizeColumnsMode = Syncfusion.WinForms.DataGrid.Enums.AutoSizeColumnsMode.Fill
                    .EditMode = Syncfusion.WinForms.DataGrid.Enums.EditMode.SingleClick
                    .ShowHeaderToolTip = True
                    .ShowToolTip = True
                    .ToolTipOption.ToolTipMode = Syncfusion.WinForms.DataGrid.Enums.ToolTipMode.Default
                    .Style.ButtonStyle.BackColor = System.Drawing.Color.White
                    .Style.ButtonStyle.PressedBackColor = System.Drawing.Color.White
                    .AllowFiltering = False
                    .AllowGrouping = True
                    .ShowGroupDropArea = False
                End With
                ' Rows are shown sorted by Category, whatever order scopeCollection holds them in.
                SfDataGrid5.SortColumnDescriptions.Add(New SortColumnDescription With {.ColumnName = "Category", .SortDirection = ListSortDirection.Ascending})
                ' Setting the data source to Nothing first makes the grid rebind even when
                ' scopeCollection is the same instance as before.
                SfDataGrid5.DataSource = Nothing
                SfDataGrid5.DataSource = scopeCollection
            End With

        Catch ex As Exception

            TaskDialog.Show("PopulateDefaults", ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Loads iniPath into a fresh iniCollection, one IniInfo per section that is not marked ignore.
    ''' </summary>
    Sub ReadIniSettings()
        ' The collection is recreated before the Try, so a failed load leaves only the sections
        ' read before the error.
        iniCollection = New ObservableCollection(Of IniInfo)
        Try
            ini = New IniFile
            ini.Load(iniPath, True)

            For Each section As IniFile.IniSection In ini.Sections

                Dim name As String = ""
                Dim unit As String = ""
                Dim availableUnits As String = ""
                Dim group As String = ""
                Dim split As Boolean = True

                ' Section names must be integers. A non-numeric name throws, the catch ends the
                ' loop, and the remaining sections are not loaded.
                Dim id As Integer = CInt(section.Name)
                Dim ignore As Boolean = False


                ' Key names are matched exactly, so "Group" or "Ignore" with different casing fall
                ' through and are ignored.
                For Each key As IniFile.IniSection.IniKey In section.Keys
                    Select Case key.Name
                        Case "Name"
                            name = key.Value
                        Case "DefaultUnit"
                            unit = key.Value
                        Case "AvailableUnits"
                            availableUnits = key.Value
                        Case "group"
                            group = key.Value
                        Case "ignore"
                            ignore = CBool(key.Value)
                    End Select
                Next
                ' Maps stored lowercase units to the display names used by the units combo, with
                ' "count" becoming "Pieces". Any other value is kept as read.
                Select Case unit
                    Case "volume"
                        unit = "Volume"
                    Case "area"
                        unit = "Area"
                    Case "length"
                        unit = "Length"
                    Case "count"
                        unit = "Pieces"
                End Select

                ' split is never read from the file, so every added entry has split = True.
                If Not ignore Then
                    iniCollection.Add(New IniInfo(id, name, unit, availableUnits, group, split))
                End If

            Next

        Catch ex As Exception
            TaskDialog.Show(OriginatingSystem, ex.Message)
        End Try
    End Sub

    Sub WriteIniSettings()



    End Sub

    Private Sub tsbSaveIni_Click(sender As Object, e As EventArgs)


    End Sub

    ''' <summary>
    ''' Rebuilds the INI file from iniCollection and overwrites iniPath, keeping the four keys
    ''' ReadIniSettings reads, apart from ignore.
    ''' </summary>
    Sub SaveIni()
        Dim defaultUnit As String
        Dim i = 0
        Try
            ' A new IniFile is used so that sections no longer in iniCollection are not written
            ' back.
            ini = New IniFile
            For Each item In iniCollection
                defaultUnit = item.DefaultUnit.ToLower
                ' Reverses ReadIniSettings' unit mapping, e.g. "Pieces" becomes "count" and
                ' "Volume" becomes "volume", so a load-then-save round trip keeps the stored form.
                If defaultUnit = "pieces" Then defaultUnit = "count"

                ini.AddSection(item.Id.ToString).AddKey("Name").Value = item.Name
                ini.AddSection(item.Id.ToString).AddKey("DefaultUnit").Value = defaultUnit
                ini.AddSection(item.Id.ToString).AddKey("AvailableUnits").Value = item.AvailableUnits
                ini.AddSection(item.Id.ToString).AddKey("group").Value = item.Group
                ' i counts sections written, so the error caption shows how many items were
                ' processed before the failure.
                i += 1
            Next
            ' The file is written only after every item is added, so an error in the loop leaves
            ' the existing file on disk unchanged.
            ini.Save(iniPath)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SerializeIniFile " + i.ToString)
        End Try

    End Sub
End Class
