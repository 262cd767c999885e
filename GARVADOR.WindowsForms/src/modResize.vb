' Scales Windows Forms controls in proportion to a change in their parent's size, and centers
' forms on the primary screen. ResizeControl turns the parent's old and new sizes into width and
' height ratios. It then scales the control's location, size, absolute table row and column sizes,
' and fonts. resize_getNewFont builds each scaled font in points for the control and for grid cell
' styles. Callers pass the parent size before and after the change; calls made off the UI thread
' are re-posted to the control's thread.
Imports System.ComponentModel
Imports System.Drawing.Text

Public Module modResize

#Region " Center form "
    ''' <summary>
    ''' Center a windows form on screen
    ''' </summary>
    Public Sub CenterForm(ByRef frm As System.Windows.Forms.Form)
        ' Only forms in the Normal state move; maximized and minimized forms keep their position.
        ' Example: a screen 1920 wide and a form 800 wide give Left = 560. A form larger than the
        ' screen gets a negative position.
        If frm.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            frm.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - frm.Width) / 2)
            frm.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - frm.Height) / 2)
        End If
    End Sub
#End Region

#Region " Resize functions "
    ' These procedures are used to resize controls in forms

    Friend Delegate Sub ResizeControlDelegate(ByRef ctl As System.Windows.Forms.Control, ByVal oldSizeParent As System.Drawing.Size, ByVal newSizeParent As System.Drawing.Size)

    ''' <summary>
    ''' Resize a control (size, location, font and column/row sizes)
    ''' </summary>
    Friend Sub ResizeControl(ByRef ctl As System.Windows.Forms.Control, ByVal oldSizeParent As System.Drawing.Size, ByVal newSizeParent As System.Drawing.Size)

        ' The equality holds only when the flag is already set in Anchor, so this detects Bottom
        ' or Right anchoring. Such controls are logged and left unchanged.
        If ctl.Anchor = (ctl.Anchor Or AnchorStyles.Bottom) OrElse ctl.Anchor = (ctl.Anchor Or AnchorStyles.Right) Then
            Trace.TraceWarning("modResize.ResizeControl('{0}'):  Cannot auto-resize and position controls anchored to the bottom and/or right.", ctl.Name)
            Exit Sub
        End If

        ' BeginInvoke queues the same call on the control's UI thread and returns at once, so the
        ' caller does not wait for the resize to finish.
        If ctl.InvokeRequired Then
            Dim d As New ResizeControlDelegate(AddressOf ResizeControl)
            ctl.BeginInvoke(d, ctl, oldSizeParent, newSizeParent)
            Exit Sub
        End If

        Dim factorW As Single
        Dim factorH As Single

        ' A zero old dimension would divide by zero below, so nothing is scaled.
        If oldSizeParent.Width = 0 OrElse oldSizeParent.Height = 0 Then
            Exit Sub
        End If
        ' Example: old 800x600 and new 1000x750 give factorW = 1.25 and factorH = 1.25.
        factorW = CSng(System.Convert.ToDouble(newSizeParent.Width) / System.Convert.ToDouble(oldSizeParent.Width))
        factorH = CSng(System.Convert.ToDouble(newSizeParent.Height) / System.Convert.ToDouble(oldSizeParent.Height))
        ' Exits only when both ratios are 0 or 1. With 800x600 to 800x600 both are 1 and the
        ' control is untouched. If only one ratio is 0 or 1, scaling goes ahead.
        If factorW = 0 OrElse factorW = 1 Then
            If factorH = 0 OrElse factorH = 1 Then
                Exit Sub
            End If
        End If

        ' Fill-docked controls take their whole size from the parent, so only their table styles
        ' and fonts are handled below.
        If ctl.Dock <> DockStyle.Fill Then
            If ctl.Dock = DockStyle.None Then
                Dim newX As Integer
                Dim newY As Integer
                Try
                    ' Math.Round with 0 digits rounds halves to even. Example: Left 100 * 1.25 =
                    ' 125. If a conversion throws, the exception is swallowed and any coordinate
                    ' not yet assigned stays 0.
                    newX = System.Convert.ToInt32(Math.Round(System.Convert.ToDouble(ctl.Left) * factorW, 0))
                    newY = System.Convert.ToInt32(Math.Round(System.Convert.ToDouble(ctl.Top) * factorH, 0))
                Catch ex As Exception

                End Try
                ctl.Location = New System.Drawing.Point(newX, newY)
            End If

            ' Top/Bottom docking fixes the width and Left/Right docking fixes the height. Only the
            ' free dimension is scaled. Example: width 200 * 1.25 = 250.
            If ctl.Dock <> DockStyle.Top AndAlso ctl.Dock <> DockStyle.Bottom Then
                ctl.Width = CInt(ctl.Width * factorW)
            End If
            If ctl.Dock <> DockStyle.Left AndAlso ctl.Dock <> DockStyle.Right Then
                ctl.Height = CInt(ctl.Height * factorH)
            End If
        End If

        ' Only Absolute column widths and row heights are scaled, by factorW and factorH
        ' respectively. Percent and AutoSize styles are left as they are.
        If TypeOf ctl Is TableLayoutPanel Then
            For Each style As ColumnStyle In CType(ctl, TableLayoutPanel).ColumnStyles
                If style.SizeType = SizeType.Absolute Then
                    style.Width *= factorW
                End If
            Next
            For Each style As RowStyle In CType(ctl, TableLayoutPanel).RowStyles
                If style.SizeType = SizeType.Absolute Then
                    style.Height *= factorH
                End If
            Next
        End If

        If TypeOf ctl Is WinFormControls.AutoCompleteComboBox Then
            'if not, occasionally the combo text box contains highlighted text (selection) - I think this is a bug in ComboBox. Took me forever to track this down!
            CType(ctl, WinFormControls.AutoCompleteComboBox).SelectionLength = 0
        End If

        Dim newFont As System.Drawing.Font
        ' Fonts follow the width ratio only, even when the height ratio differs. Labels and check
        ' boxes also get the weight rule in resize_getNewFont. Nothing comes back when the scaled
        ' size would fall under 6 points, and the font is then kept.
        newFont = resize_getNewFont(ctl.Font, factorW, TypeOf ctl Is Label OrElse TypeOf ctl Is CheckBox) 'create resize new font for controls other than text entry boxes
        Dim changeFont As Boolean = (newFont IsNot Nothing)
        If changeFont = True Then
            ' Controls that are not a DataGridView always take the new font. A DataGridView is
            ' skipped only when its parent is one of the two wrapper grid types. The wrapper
            ' branches below scale the cell style fonts instead.
            changeFont = Not TypeOf ctl Is DataGridView OrElse (Not TypeOf ctl.Parent Is WinFormControls.CollectionDataGridView AndAlso Not TypeOf ctl.Parent Is WinFormControls.DataTableGridView)
        End If
        If changeFont = True Then
            ctl.Font = newFont

            ' Every table style of a DataGrid gets the same new header font.
            If TypeOf ctl Is DataGrid Then
                For Each tbl As DataGridTableStyle In CType(ctl, DataGrid).TableStyles
                    tbl.HeaderFont = newFont
                Next
            End If

            If TypeOf ctl Is WinFormControls.DataTableGridView Then
                With CType(ctl, WinFormControls.DataTableGridView)
                    ' This is a reference test. A cell style that already shares the control's
                    ' font object is not scaled a second time.
                    If .DefaultCellStyle.Font IsNot newFont Then
                        Dim scaledFont As System.Drawing.Font = resize_getNewFont(.DefaultCellStyle.Font, factorW, False)
                        If scaledFont IsNot Nothing Then
                            .DefaultCellStyle.Font = scaledFont
                        End If
                    End If
                    ' The height of "Xy" in the cell font, which covers ascender and descender, is
                    ' measured in the font's own unit and floored into RowHeight.
                    Dim gr As Graphics = Graphics.FromHwnd(ctl.Handle)
                    ' the Default PageUnit for a Graphics object created with CreateGraphics() or FromHwnd is GraphicsUnit.Pixel
                    gr.PageUnit = .DefaultCellStyle.Font.Unit
                    Dim AFontSize As System.Drawing.SizeF = gr.MeasureString("Xy", .DefaultCellStyle.Font, 1)
                    gr.Dispose()
                    .RowHeight = CInt(Math.Floor(AFontSize.Height))
                    If .ColumnHeadersDefaultCellStyle.Font IsNot newFont Then
                        ' Column headers use the weight rule, so they turn bold once they reach 9
                        ' points.
                        Dim scaledFont As System.Drawing.Font = resize_getNewFont(.ColumnHeadersDefaultCellStyle.Font, factorW, True)
                        If scaledFont IsNot Nothing Then
                            .ColumnHeadersDefaultCellStyle.Font = scaledFont
                        End If
                    End If

                    ' Each column's own cell font is scaled without a weight change. Fill columns
                    ' also scale MinimumWidth, so 80 becomes 100 at factor 1.25.
                    For Each AColumn As System.Windows.Forms.DataGridViewColumn In .Columns
                        Dim scaledFont As System.Drawing.Font = resize_getNewFont(AColumn.DefaultCellStyle.Font, factorW, False)
                        If scaledFont IsNot Nothing Then
                            AColumn.DefaultCellStyle.Font = scaledFont
                        End If
                        If AColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                            AColumn.MinimumWidth *= factorW
                        End If
                    Next
                    If .Rows.Count > 0 Then 'Note: something funky happens if not. Resizing flickers
                        .UpdateRowHeightInfo()
                    End If
                End With
            End If

            ' Repeats the wrapper-grid steps above for this second grid type.
            If TypeOf ctl Is WinFormControls.CollectionDataGridView Then
                With CType(ctl, WinFormControls.CollectionDataGridView)
                    If .DefaultCellStyle.Font IsNot newFont Then
                        Dim scaledFont As System.Drawing.Font = resize_getNewFont(.DefaultCellStyle.Font, factorW, False)
                        If scaledFont IsNot Nothing Then
                            .DefaultCellStyle.Font = scaledFont
                        End If
                    End If
                    Dim gr As Graphics = Graphics.FromHwnd(ctl.Handle)
                    ' the Default PageUnit for a Graphics object created with CreateGraphics() or FromHwnd is GraphicsUnit.Pixel
                    gr.PageUnit = .DefaultCellStyle.Font.Unit
                    Dim AFontSize As System.Drawing.SizeF = gr.MeasureString("Xy", .DefaultCellStyle.Font, 1)
                    gr.Dispose()
                    .RowHeight = CInt(Math.Floor(AFontSize.Height))
                    If .ColumnHeadersDefaultCellStyle.Font IsNot newFont Then
                        Dim scaledFont As System.Drawing.Font = resize_getNewFont(.ColumnHeadersDefaultCellStyle.Font, factorW, True)
                        If scaledFont IsNot Nothing Then
                            .ColumnHeadersDefaultCellStyle.Font = scaledFont
                        End If
                    End If

                    For Each AColumn As System.Windows.Forms.DataGridViewColumn In .Columns
                        Dim scaledFont As System.Drawing.Font = resize_getNewFont(AColumn.DefaultCellStyle.Font, factorW, False)
                        If scaledFont IsNot Nothing Then
                            AColumn.DefaultCellStyle.Font = scaledFont
                        End If
                        If AColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                            AColumn.MinimumWidth *= factorW
                        End If
                    Next

                    If .Rows.Count > 0 Then 'Note: something funky happens if not. Resizing flickers
                        .UpdateRowHeightInfo()
                    End If

                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when oldFont is Nothing, when factor is 0, or when the scaled size is under
    ''' 6 points; callers read Nothing as keep the current font. The size is taken from SizeInPoints
    ''' and the new font is built in points, so a font given in another unit keeps its physical
    ''' size. With modifyFontWeight the style becomes Regular below 9 points and Bold at or above
    ''' it. Otherwise the old style is kept.
    ''' </summary>
    Private Function resize_getNewFont(ByVal oldFont As System.Drawing.Font, ByVal factor As Single, ByVal modifyFontWeight As Boolean) As System.Drawing.Font

        Dim newFont As System.Drawing.Font = Nothing
        Dim newSize As Single
        If oldFont IsNot Nothing AndAlso factor <> 0 Then
            newSize = oldFont.SizeInPoints * factor
            ' Example: 8.25 * 1.25 = 10.3125 gives Bold with modifyFontWeight, 8.25 * 0.9 = 7.425
            ' gives Regular, and 8.25 * 0.7 = 5.775 returns Nothing.
            If newSize >= 6 Then
                If modifyFontWeight Then
                    'modifying the font weight helps the font stand out more (besides this is what the factory form editor does)
                    If newSize < 9 Then
                        newFont = New Font(oldFont.FontFamily, newSize, FontStyle.Regular, GraphicsUnit.Point, CType(0, System.Byte))
                    Else
                        newFont = New Font(oldFont.FontFamily, newSize, FontStyle.Bold, GraphicsUnit.Point, CType(0, System.Byte))
                    End If
                Else
                    newFont = New Font(oldFont.FontFamily, newSize, oldFont.Style, GraphicsUnit.Point, CType(0, System.Byte))
                End If
            End If

        End If

        Return newFont
    End Function

#End Region

End Module
