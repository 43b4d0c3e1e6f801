' Dialog for editing a semicolon-separated keyword list for one field. The list box holds the
' entries, and the combo box offers values from myDocuWare.GetSelectList when dropped down.
' Button3 moves typed text into the list, and a double-click moves an entry back for editing.
' Button2 joins the list into keyWords and closes; Button1 closes without touching keyWords.
Imports System.Globalization

Public Class fKeyWord

   Dim sFieldName As String

   Public Sub New(ByVal sEntries As String, ByVal sField As String, ByVal isoLang As Byte)
      ' Any isoLang other than English gives German; the culture is set before InitializeComponent
      ' so localized resources load in that language.
      Dim sLang As String = "de"
      If isoLang = Language.English Then sLang = "en"
      My.Application.ChangeUICulture(sLang)
      Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(sLang)
      Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(sLang)
      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      Application.EnableVisualStyles()
      sFieldName = sField
      ' Empty pieces are skipped and others trimmed, so "a; b;;" gives "a" and "b".
      Dim sItems() As String = Split(sEntries, ";")
      For Each sItem As String In sItems
         If sItem = "" Then Continue For
         _lbKeyWords.Items.Add(sItem.Trim)
      Next

   End Sub

   Friend Sub GetSelectlist(ByVal selectiv As Boolean)

      Dim cbx As ComboBox = _cbxValue
      If TypeOf cbx Is ComboBox Then

         Try
            Dim fields As New myDocuWare.DocuWareFields

            ' When selectiv is False and the combo has text, that text goes to GetSelectList as a
            ' value of this field.
            If selectiv = False AndAlso cbx.Text <> "" Then 'add current value
               Dim field As myDocuWare.DocuWareField = New myDocuWare.DocuWareField
               field._FieldName = sFieldName
               field._FieldValue = cbx.Text
               fields.Add(field)
            End If

            Dim sList As Collection = myDocuWare.GetSelectList(sFieldName, fields, selectiv)
            cbx.Items.Clear()
            For Each item As String In sList
               cbx.Items.Add(item)
               ' The check runs after adding, so at most 1001 items are shown.
               If cbx.Items.Count > 1000 Then Exit For
            Next
         Catch ex As Exception

         End Try

      End If

   End Sub

   Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
      Me.Close()
   End Sub

   Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
      keyWords = ""
      Dim s As New Text.StringBuilder
      For Each item As String In _lbKeyWords.Items
         s.Append(item & ";")
      Next
      ' TrimEnd drops the final ";" left by the loop; an empty list gives an empty keyWords.
      keyWords = s.ToString.Trim.TrimEnd(";")

      Me.Close()
   End Sub

   Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
      If _cbxValue.Text <> "" Then
         ' Unlike the constructor, pieces are neither trimmed nor skipped when empty, so "a;;b"
         ' adds an empty entry.
         If _cbxValue.Text.Contains(";") Then
            Dim values() As String = Split(_cbxValue.Text, ";")
            For Each value As String In values
               _lbKeyWords.Items.Add(value)
            Next
         Else
            _lbKeyWords.Items.Add(_cbxValue.Text)
         End If
         _cbxValue.Text = ""
         _cbxValue.Focus()
      End If
   End Sub

   Private Sub _lbKeyWords_DoubleClick(sender As Object, e As EventArgs) Handles _lbKeyWords.DoubleClick
      If _lbKeyWords.SelectedItems.Count > 0 Then
         _cbxValue.Text = _lbKeyWords.SelectedItem
         _lbKeyWords.Items.RemoveAt(_lbKeyWords.SelectedIndex)
      End If
   End Sub

   Private Sub _cbxValue_DropDown(sender As Object, e As EventArgs) Handles _cbxValue.DropDown
      GetSelectlist(False)
   End Sub

End Class
