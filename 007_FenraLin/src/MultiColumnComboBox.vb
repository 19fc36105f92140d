' Implements an owner-drawn combo box whose drop-down shows each data-source item as a row of
' side-by-side columns. When the data source changes, the items are copied into a private
' DataTable. The shared row height and each column's width are then measured from the cell
' contents, and the drop-down size is computed from those values. Column objects raise a change
' event from their Width and Visible setters, and the combo box listens for it, so the drop-down
' is resized whenever a column is changed later. Drawing reads rows from the same table by item
' index and lays out the visible columns from left to right.
Option Explicit On

''' <summary>
''' Holds one drop-down column's layout. Both setters raise the change event even when the value is
''' unchanged, so every assignment lets a subscriber recompute the layout.
''' </summary>
Public Class MultiColumnComboBoxDropDownListColumn
    Public Event MultiColumnComboBoxDropDownListColumnChanged()

    Private sngWidth As Single
    Public Property Width() As Single
        Get
            Width = sngWidth
        End Get
        Set(ByVal value As Single)
            sngWidth = value
            RaiseEvent MultiColumnComboBoxDropDownListColumnChanged()
        End Set
    End Property

    Private isVisible As Boolean
    Public Property Visible() As Boolean
        Get
            Visible = isVisible
        End Get
        Set(ByVal value As Boolean)
            isVisible = value
            RaiseEvent MultiColumnComboBoxDropDownListColumnChanged()
        End Set
    End Property

End Class

Public Class MultiColumnComboBox
    Inherits System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Shadowed as read-only and hidden from the designer and property grid, so DrawMode cannot be
    ''' set through this type; the constructor sets the base value instead.
    ''' </summary>
    <System.ComponentModel.Category("CustomProperty"), _
    System.ComponentModel.Description("Colonnes de la dropdownlist"), _
    System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public Shadows ReadOnly Property DrawMode() As System.Windows.Forms.DrawMode
        Get
            Return MyBase.DrawMode
        End Get
    End Property

    Public Sub New()

        Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.FlatStyle = Windows.Forms.FlatStyle.System
        ' OwnerDrawVariable makes the control call OnMeasureItem and OnDrawItem for each item.
        If Me.DesignMode = False Then MyBase.DrawMode = Windows.Forms.DrawMode.OwnerDrawVariable
        fFont = New System.Drawing.Font("Calibri Light", 10, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
    End Sub

    ''' <summary>
    ''' Keyed by zero-based DataTable column index; OnDrawItem and SetDropDownSize look columns up
    ''' by that key.
    ''' </summary>
    Private lstMyCol As New SortedList(Of Integer, MultiColumnComboBoxDropDownListColumn)
    <System.ComponentModel.Category("CustomProperty"), _
    System.ComponentModel.Description("Colonnes de la dropdownlist"), _
    System.ComponentModel.DesignerSerializationVisibility( _
        System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property DropDownListColumns() As System.Collections.Generic.SortedList(Of Integer, MultiColumnComboBoxDropDownListColumn)
        Get
            DropDownListColumns = lstMyCol
        End Get
        Set(ByVal value As System.Collections.Generic.SortedList(Of Integer, MultiColumnComboBoxDropDownListColumn))
            lstMyCol = value
        End Set
    End Property

    Private sngItemHeight As Single
    Private cComboBoxSelectedRowGradientColor1 As Color = Color.LightBlue
    Private cComboBoxSelectedRowGradientColor2 As Color = Color.WhiteSmoke

    Private fFont As Font

    Private Const cstVerticalLineWidth As Integer = 1
    Private Const cstSpcBeforeStringText As Integer = 2
    Private Const cstSpcAfterStringText As Integer = 2

    ''' <summary>
    ''' Every item gets the same measured height; the Single is converted to the Integer ItemHeight.
    ''' </summary>
    Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        'set the item height
        e.ItemHeight = Me.sngItemHeight
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' A negative index means there is no item to draw.
        If e.Index < 0 Then Exit Sub
        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
            e.DrawBackground()
        Else
            e.DrawBackground()
        End If
        'on dessin les elements
        Dim sngLineXpos As Single = 0
        Dim strText As String
        Dim imgPict As System.Drawing.Image
        ' The x position restarts at 0 for each row. With visible widths 30 and 50, the first cell
        ' starts at x=2 and the second at 2+30+2+2 = 36. A cell that is neither text nor image
        ' still adds the leading 2 but no width, so later cells shift left.
        For idx As Integer = 0 To DropDownDataTable.Columns.Count - 1
            If lstMyCol(idx).Visible = True Then
                sngLineXpos += MultiColumnComboBox.cstSpcBeforeStringText
                'Be sure the object could be draw
                Dim toObject As Object = DropDownDataTable.Rows(e.Index)(idx)
                If TypeOf toObject Is String Then
                    strText = CType(toObject, String)
                    e.Graphics.DrawString(strText, Me.fFont, Brushes.White, New System.Drawing.RectangleF(sngLineXpos, e.Bounds.Y + 1, Me.lstMyCol(idx).Width, e.Bounds.Height))
                    sngLineXpos += Me.lstMyCol(idx).Width + MultiColumnComboBox.cstSpcAfterStringText
                ElseIf TypeOf toObject Is System.Drawing.Image Then
                    imgPict = CType(toObject, System.Drawing.Image)
                    e.Graphics.DrawImage(imgPict, New System.Drawing.RectangleF(sngLineXpos, e.Bounds.Y + 1, Me.lstMyCol(idx).Width, e.Bounds.Height))
                    sngLineXpos += Me.lstMyCol(idx).Width + MultiColumnComboBox.cstSpcAfterStringText
                End If
            End If

        Next

        e.DrawFocusRectangle()
    End Sub

    Private DropDownDataTable As New System.Data.DataTable
    Private Sub LoadDropDownDataTable()
        DropDownDataTable = New System.Data.DataTable
        ' With no manager or an empty list the table stays empty, so measuring then clears every
        ' column and sizing falls back to the control's own width and height.
        If DataManager Is Nothing OrElse DataManager.List.Count = 0 Then Exit Sub

        'https://stackoverflow.com/questions/494916/how-to-create-a-datatable-by-inferring-the-column-object-name-type-from-the-pro
        Dim oType As Type = DataManager.List.Item(0).GetType()

        ' An array source becomes a single column holding each element's ToString() text.
        Select Case TypeOf DataManager.List Is Array
            Case True
                DropDownDataTable.Columns.Add("C")
                For Each o As Object In DataManager.List
                    Dim dr As DataRow
                    dr = DropDownDataTable.NewRow
                    dr(0) = o.ToString()
                    DropDownDataTable.Rows.Add(dr)
                Next
            Case Else
                Select Case TypeOf DataManager.List Is DataView
                    ' A DataView supplies a copy of its rows in view order, so the view's sort and
                    ' filter are applied here.
                    Case True : DropDownDataTable = DirectCast(DataManager.List, Data.DataView).ToTable()
                    Case Else
                        'https://www.codeproject.com/Tips/878346/How-to-Create-a-Data-Table-Field-Name-and-Field-Co
                        Dim oProps As System.Reflection.PropertyInfo() = DataManager.List.Item(0).GetType().GetProperties()

                        For Each pi As System.Reflection.PropertyInfo In oProps
                            DropDownDataTable.Columns.Add(pi.Name)
                        Next

                        For Each o As Object In DataManager.List
                            Dim dr As DataRow
                            dr = DropDownDataTable.NewRow

                            For Each pi In oProps
                                ' Null property values are stored as DBNull.Value, the table's
                                ' empty-cell marker.
                                dr(pi.Name) = If(pi.GetValue(o, Nothing), DBNull.Value)
                            Next

                            DropDownDataTable.Rows.Add(dr)

                        Next
                        'https://stackoverflow.com/questions/2352567/generic-method-for-list-to-datatable
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Sums 2 + width + 2 for each visible column, so visible widths 30 and 50 give 34 + 54 = 88.
    ''' Runs after measuring, and again whenever a subscribed column's Width or Visible changes.
    ''' </summary>
    Private Sub SetDropDownSize()
        Dim sng As Single = 0.0
        Dim DropDownWidth As Integer
        For idx As Integer = 0 To Me.lstMyCol.Count - 1
            If lstMyCol(idx).Visible = True Then
                'add the column width
                sng = MultiColumnComboBox.cstSpcBeforeStringText + sng + Me.lstMyCol(idx).Width + MultiColumnComboBox.cstSpcAfterStringText
            End If

        Next
        DropDownWidth = sng

        'ADD ajouter pour éviter bug si datasource vide
        If DropDownWidth <= 0 Then DropDownWidth = Me.Width

        Me.DropDownWidth = DropDownWidth

        ' With no measured rows the height stays 0 and the drop-down takes the control's height.
        ' Otherwise it fits MaxDropDownItems rows, for example 17 x 8 = 136.
        If Me.sngItemHeight = 0 Then
            Me.DropDownHeight = Me.Height
        Else
            'show maxitem elements 
            Me.DropDownHeight = CInt(Me.sngItemHeight) * Me.MaxDropDownItems
        End If

    End Sub
    ''' <summary>
    ''' Measures every cell with fFont to set one shared row height and each column's width, then
    ''' sizes the drop-down.
    ''' </summary>
    Private Sub InitializeDropDownColumn()
        'https://stackoverflow.com/questions/7879069/insert-multiple-rows-response


        Me.lstMyCol.Clear()
        'formule de calcul de la taille 13 de font caractère = 12,0000
        'https://stackoverflow.com/questions/3592987/how-to-get-the-size-of-a-font/3593000#3593000

        'create a personnal graphspanel
        Dim oGraphic As System.Drawing.Graphics = Me.CreateGraphics()
        'setting the minimum size 
        Me.sngItemHeight = 0
        ' Row height becomes the tallest cell plus 2, and column width becomes the widest cell
        ' plus 1. A text cell measuring 40.3 by 15 gives a height of 17 and a width of 41.3.
        For Each oDR As System.Data.DataRow In DropDownDataTable.Rows
            'creating a best width
            For iter As Integer = 0 To DropDownDataTable.Columns.Count - 1
                Dim szStringSizef As System.Drawing.SizeF

                If TypeOf oDR(iter) Is String Then
                    szStringSizef = oGraphic.MeasureString(CType(oDR(iter), String), Me.fFont)
                Else
                    ' Non-text cells, such as images or DBNull, are measured as a fixed 18 by 16
                    ' box.
                    szStringSizef = New System.Drawing.SizeF(18, 16)
                End If

                If Me.sngItemHeight < szStringSizef.Height Then
                    Me.sngItemHeight = CType(szStringSizef.Height + 2, Single)
                End If

                If Me.lstMyCol.ContainsKey(iter) Then
                    If Me.lstMyCol.Item(iter).Width < szStringSizef.Width Then
                        ' Widening an existing column raises its change event, so the drop-down is
                        ' resized during measuring as well as at the end.
                        Me.lstMyCol.Item(iter).Width = szStringSizef.Width + 1
                    End If
                Else

                    Dim MultiColumnComboBoxDropDownListColumn As New MultiColumnComboBoxDropDownListColumn
                    MultiColumnComboBoxDropDownListColumn.Width = szStringSizef.Width + 1
                    MultiColumnComboBoxDropDownListColumn.Visible = True
                    lstMyCol.Add(iter, MultiColumnComboBoxDropDownListColumn)
                    ' The handler is attached after the initial Width and Visible are set, so
                    ' creating a column triggers no resize of its own; the final SetDropDownSize
                    ' call covers it.
                    AddHandler MultiColumnComboBoxDropDownListColumn.MultiColumnComboBoxDropDownListColumnChanged, AddressOf SetDropDownSize
                End If
            Next
        Next
        oGraphic.Dispose()

        SetDropDownSize()

    End Sub

    Protected Overrides Sub OnDataSourceChanged(ByVal e As System.EventArgs)
        ' The base call runs first so DataManager reflects the new source. The table must be
        ' loaded before measuring, because measuring reads its rows.
        MyBase.OnDataSourceChanged(e)
        LoadDropDownDataTable()
        InitializeDropDownColumn()
    End Sub

End Class
