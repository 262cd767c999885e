' Fills a given auto-complete combo box with a pick list of hour amounts: one blank entry whose
' value is -1, then quarter hours from 0:00 up to 12:00. Each item pairs a decimal hour count with
' an h:mm label. After binding, the box shows the label while its selected value is the decimal.
Imports WinFormControls

Public Class Constants

    ''' <summary>
    ''' Only the control's binding properties are set; the parameter itself is never reassigned, so
    ''' ByRef has no effect here.
    ''' </summary>
    Public Shared Sub FillHours(ByRef _acHours As AutoCompleteComboBox)
        Dim listHours As New ArrayList
        ' -1 because that is an effective, but invalid hour.  (Often overridden by vacation or sick time.)
        listHours.Add(New cComboBoxDecimalItem(-1D, ""))
        ' Values step by 0.25 hours, and each label's minutes are the fraction times 60, e.g.
        ' 1.75D is 1 hour plus 0.75 * 60 = 45 minutes, giving "1:45". From 0 to 12 that makes 49
        ' entries, 50 with the blank one.
        listHours.Add(New cComboBoxDecimalItem(0D, "0:00"))
        listHours.Add(New cComboBoxDecimalItem(0.25D, "0:15"))
        listHours.Add(New cComboBoxDecimalItem(0.5D, "0:30"))
        listHours.Add(New cComboBoxDecimalItem(0.75D, "0:45"))
        listHours.Add(New cComboBoxDecimalItem(1D, "1:00"))
        listHours.Add(New cComboBoxDecimalItem(1.25D, "1:15"))
        listHours.Add(New cComboBoxDecimalItem(1.5D, "1:30"))
        listHours.Add(New cComboBoxDecimalItem(1.75D, "1:45"))
        listHours.Add(New cComboBoxDecimalItem(2D, "2:00"))
        listHours.Add(New cComboBoxDecimalItem(2.25D, "2:15"))
        listHours.Add(New cComboBoxDecimalItem(2.5D, "2:30"))
        listHours.Add(New cComboBoxDecimalItem(2.75D, "2:45"))
        listHours.Add(New cComboBoxDecimalItem(3D, "3:00"))
        listHours.Add(New cComboBoxDecimalItem(3.25D, "3:15"))
        listHours.Add(New cComboBoxDecimalItem(3.5D, "3:30"))
        listHours.Add(New cComboBoxDecimalItem(3.75D, "3:45"))
        listHours.Add(New cComboBoxDecimalItem(4D, "4:00"))
        listHours.Add(New cComboBoxDecimalItem(4.25D, "4:15"))
        listHours.Add(New cComboBoxDecimalItem(4.5D, "4:30"))
        listHours.Add(New cComboBoxDecimalItem(4.75D, "4:45"))
        listHours.Add(New cComboBoxDecimalItem(5D, "5:00"))
        listHours.Add(New cComboBoxDecimalItem(5.25D, "5:15"))
        listHours.Add(New cComboBoxDecimalItem(5.5D, "5:30"))
        listHours.Add(New cComboBoxDecimalItem(5.75D, "5:45"))
        listHours.Add(New cComboBoxDecimalItem(6D, "6:00"))
        listHours.Add(New cComboBoxDecimalItem(6.25D, "6:15"))
        listHours.Add(New cComboBoxDecimalItem(6.5D, "6:30"))
        listHours.Add(New cComboBoxDecimalItem(6.75D, "6:45"))
        listHours.Add(New cComboBoxDecimalItem(7D, "7:00"))
        listHours.Add(New cComboBoxDecimalItem(7.25D, "7:15"))
        listHours.Add(New cComboBoxDecimalItem(7.5D, "7:30"))
        listHours.Add(New cComboBoxDecimalItem(7.75D, "7:45"))
        listHours.Add(New cComboBoxDecimalItem(8D, "8:00"))
        listHours.Add(New cComboBoxDecimalItem(8.25D, "8:15"))
        listHours.Add(New cComboBoxDecimalItem(8.5D, "8:30"))
        listHours.Add(New cComboBoxDecimalItem(8.75D, "8:45"))
        listHours.Add(New cComboBoxDecimalItem(9D, "9:00"))
        listHours.Add(New cComboBoxDecimalItem(9.25D, "9:15"))
        listHours.Add(New cComboBoxDecimalItem(9.5D, "9:30"))
        listHours.Add(New cComboBoxDecimalItem(9.75D, "9:45"))
        listHours.Add(New cComboBoxDecimalItem(10D, "10:00"))
        listHours.Add(New cComboBoxDecimalItem(10.25D, "10:15"))
        listHours.Add(New cComboBoxDecimalItem(10.5D, "10:30"))
        listHours.Add(New cComboBoxDecimalItem(10.75D, "10:45"))
        listHours.Add(New cComboBoxDecimalItem(11D, "11:00"))
        listHours.Add(New cComboBoxDecimalItem(11.25D, "11:15"))
        listHours.Add(New cComboBoxDecimalItem(11.5D, "11:30"))
        listHours.Add(New cComboBoxDecimalItem(11.75D, "11:45"))
        ' 12 hours is the largest amount the list offers.
        listHours.Add(New cComboBoxDecimalItem(12D, "12:00"))

        ' "Value" and "Display" are resolved by name against cComboBoxDecimalItem's public
        ' properties at binding time, so they must match those property names exactly.
        With _acHours
            .DataSource = listHours
            .ValueMember = "Value"
            .DisplayMember = "Display"
        End With
    End Sub

End Class
