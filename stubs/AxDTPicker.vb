' Stands in for the DTPicker ActiveX control, which has no COM here to host it: a DateTimePicker
' that asks its FormatSize and FormatEvent handlers for the text of each run of X in CustomFormat,
' padded or cut to the size FormatSize gives.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace MSComCtl2
    Public Enum FormatConstants
        dtpCustom
    End Enum
End Namespace

Namespace AxMSComCtl2
    Public Class DDTPickerEvents_FormatSizeEvent
        Public callbackField As String
        Public Size As Short
    End Class

    Public Class DDTPickerEvents_FormatEvent
        Public callbackField As String
        Public formattedString As String
    End Class

    Public Class AxDTPicker
        Inherits DateTimePicker
        Implements ISupportInitialize

        Private mFormat As MSComCtl2.FormatConstants
        Private mCustomFormat As String = ""

        Public Event FormatSize(ByVal sender As Object, ByVal e As DDTPickerEvents_FormatSizeEvent)
        Public Event FormatEvent(ByVal sender As Object, ByVal e As DDTPickerEvents_FormatEvent)

        Public Property OcxState As AxHost.State

        Public Shadows Property Format As MSComCtl2.FormatConstants
            Get
                Return mFormat
            End Get
            Set(ByVal value As MSComCtl2.FormatConstants)
                mFormat = value
                If value = MSComCtl2.FormatConstants.dtpCustom Then MyBase.Format = DateTimePickerFormat.Custom
                ShowFields()
            End Set
        End Property

        Public Shadows Property CustomFormat As String
            Get
                Return mCustomFormat
            End Get
            Set(ByVal value As String)
                mCustomFormat = value
                ShowFields()
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
            ShowFields()
            MyBase.OnValueChanged(eventargs)
        End Sub

        ' Mono's DateTimePicker forgets its selected part when the format changes: it is selected
        ' again, so that the arrow keys go on stepping the date.
        Private Shared ReadOnly SelectedPart As MethodInfo = GetType(DateTimePicker).GetMethod("GetSelectedPartIndex", BindingFlags.NonPublic Or BindingFlags.Instance)
        Private Shared ReadOnly SelectPart As MethodInfo = GetType(DateTimePicker).GetMethod("SelectPart", BindingFlags.NonPublic Or BindingFlags.Instance)

        ' Puts each callback field's text, quoted as a literal, in the format the picker shows.
        Private Sub ShowFields()
            Dim part As Object = SelectedPart.Invoke(Me, Nothing)
            MyBase.CustomFormat = Regex.Replace(mCustomFormat, "X+", AddressOf FieldText)
            If part >= 0 Then SelectPart.Invoke(Me, New Object() {part})
        End Sub

        Private Function FieldText(ByVal field As Match) As String
            Dim sizeArgs As New DDTPickerEvents_FormatSizeEvent With {.callbackField = field.Value}
            RaiseEvent FormatSize(Me, sizeArgs)
            Dim textArgs As New DDTPickerEvents_FormatEvent With {.callbackField = field.Value, .formattedString = ""}
            RaiseEvent FormatEvent(Me, textArgs)
            Dim text As String = If(textArgs.formattedString, "").PadRight(sizeArgs.Size).Substring(0, sizeArgs.Size)
            Return If(text = "", "", "'" & text & "'")
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
