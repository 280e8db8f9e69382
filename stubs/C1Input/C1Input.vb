' Stand-in for ComponentOne C1Input (not the vendor's code), written from this project's calls: classEditCell
' (classNumericEdit Inherits C1NumericEdit, classTextEdit Inherits C1TextBox, Overrides OnEnter/OnTextChanged/
' OnModifiedChanged), classSpread, moduleSysControls (C1DropDownControl) and ucCompletionCalculationMethod
' (C1NumericEdit in a designer, PostValidated, EditMode, ValidateText). The editors are WinForms text boxes; the
' numeric editor shows Value in its format and reads typed text back as a Decimal.
Imports System.ComponentModel
Imports System.Globalization

Namespace C1.Win.C1Input

    Public Enum VerticalAlignEnum
        Top
        Middle
        Bottom
        Center = Middle
    End Enum

    Public Enum FormatTypeEnum
        DefaultFormat
        GeneralNumber
        Currency
        Percent
        CustomFormat
    End Enum

    <Flags>
    Public Enum DropDownControlButtonFlags
        None = 0
        DropDown = 1
        UpDown = 2
    End Enum

    <Flags>
    Public Enum FormatInfoInheritFlags
        None = 0
    End Enum

    Public Enum VisualStyle
        Custom
        Office2010Blue
    End Enum

    Public Enum DropDownStyle
        [Default]
        DropDownList
    End Enum

    Public Class PostValidationEventArgs
        Inherits EventArgs
        Public Sub New(succeeded As Boolean, value As Object)
            Me.Succeeded = succeeded
            Me.Value = value
        End Sub
        Public ReadOnly Property Succeeded As Boolean
        Public ReadOnly Property Value As Object
    End Class

    Public Delegate Sub PostValidationEventHandler(sender As Object, e As PostValidationEventArgs)

    ''' <summary>Format settings used while editing.</summary>
    Public Class FormatInfo
        Public Property CustomFormat As String
        Public Property Inherit As FormatInfoInheritFlags
    End Class

    ''' <summary>Appearance of the drop-down calculator (kept only).</summary>
    Public Class CalculatorSettings
        Public Property BackColor As Color
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class

    ''' <summary>A text box with the C1 editor settings. Modified/OnModifiedChanged come from TextBoxBase.</summary>
    Public Class C1TextBox
        Inherits TextBox
        Implements ISupportInitialize

        Public Property VerticalAlign As VerticalAlignEnum
        Public Property DisabledForeColor As Color
        Public Property GapHeight As Integer
        Public Property ImagePadding As Padding
        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1DropDownControl
        Inherits C1TextBox
        Public Property VisibleButtons As DropDownControlButtonFlags = DropDownControlButtonFlags.DropDown
        Public Property DropDownStyle As DropDownStyle
            Get
                Return If(Me.ReadOnly, DropDownStyle.DropDownList, DropDownStyle.Default)
            End Get
            Set(value As DropDownStyle)
                ' DropDownList blocks typing.
                Me.ReadOnly = (value = DropDownStyle.DropDownList)
            End Set
        End Property
    End Class

    ''' <summary>A number editor: Value (Decimal, or DBNull for empty text with EmptyAsNull) is shown in
    ''' FormatType/CustomFormat; between Enter and Leave the box is in EditMode and the typed text is read back
    ''' by ValidateText, which raises PostValidated.</summary>
    Public Class C1NumericEdit
        Inherits C1DropDownControl

        Private _value As Object = 0D
        Private _formatType As FormatTypeEnum = FormatTypeEnum.GeneralNumber
        Private _customFormat As String
        Private culture As CultureInfo = CultureInfo.CurrentCulture
        Private settingText As Boolean
        Private textEdited As Boolean
        Private _editMode As Boolean

        Public Event PostValidated As PostValidationEventHandler

        Public Sub New()
            VisibleButtons = DropDownControlButtonFlags.UpDown
            refreshText()
        End Sub

        Public ReadOnly Property Calculator As New CalculatorSettings
        Public ReadOnly Property EditFormat As New FormatInfo
        Public Property EmptyAsNull As Boolean

        ''' <summary>The value; while the text is being edited it is read from the text.</summary>
        Public Property Value As Object
            Get
                If textEdited Then
                    Dim v As Object = Nothing
                    If tryParse(Text, v) Then Return v
                End If
                Return _value
            End Get
            Set(value As Object)
                If value Is Nothing Then value = DBNull.Value
                If Not TypeOf value Is DBNull Then value = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
                _value = value
                refreshText()
            End Set
        End Property

        Public Property FormatType As FormatTypeEnum
            Get
                Return _formatType
            End Get
            Set(value As FormatTypeEnum)
                _formatType = value
                refreshText()
            End Set
        End Property

        Public Property CustomFormat As String
            Get
                Return _customFormat
            End Get
            Set(value As String)
                _customFormat = value
                refreshText()
            End Set
        End Property

        ''' <summary>True while the control has focus and its text is being edited.</summary>
        Public ReadOnly Property EditMode As Boolean
            Get
                Return _editMode
            End Get
        End Property

        Public Sub SetCultureInfo(ci As CultureInfo)
            culture = If(ci, CultureInfo.CurrentCulture)
            refreshText()
        End Sub

        ''' <summary>Reads the text into Value and raises PostValidated (Succeeded False for text that is not a
        ''' number; Value then stays as it was).</summary>
        Public Function ValidateText() As Boolean
            Dim v As Object = Nothing
            Dim ok As Boolean = tryParse(Text, v)
            If ok Then
                _value = v
                refreshText()
            End If
            RaiseEvent PostValidated(Me, New PostValidationEventArgs(ok, If(ok, v, _value)))
            Return ok
        End Function

        Private Function formatString() As String
            Select Case _formatType
                Case FormatTypeEnum.Currency
                    Return "C"
                Case FormatTypeEnum.Percent
                    Return "P"
                Case FormatTypeEnum.CustomFormat
                    Return If(String.IsNullOrEmpty(_customFormat), "G", _customFormat)
                Case Else
                    Return "G"
            End Select
        End Function

        Private Sub refreshText()
            settingText = True
            If _value Is Nothing OrElse TypeOf _value Is DBNull Then
                Text = ""
            Else
                Text = CDec(_value).ToString(formatString, culture)
            End If
            settingText = False
            textEdited = False
        End Sub

        ''' <summary>Percent text ("25%", or any text while the format is a percent one) is read as a fraction.</summary>
        Private Function tryParse(s As String, ByRef result As Object) As Boolean
            Dim nfi As NumberFormatInfo = culture.NumberFormat
            s = If(s, "").Trim
            If s = "" Then
                result = If(EmptyAsNull, CObj(DBNull.Value), CObj(0D))
                Return True
            End If
            Dim percent As Boolean = s.Contains(nfi.PercentSymbol) OrElse s.Contains("%") OrElse
                formatString.StartsWith("P", StringComparison.OrdinalIgnoreCase)
            s = s.Replace(nfi.PercentSymbol, "").Replace("%", "").Replace(nfi.CurrencySymbol, "").Trim
            Dim d As Decimal
            If Not Decimal.TryParse(s, NumberStyles.Any, nfi, d) Then Return False
            If percent Then d /= 100D
            result = d
            Return True
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If Not settingText Then textEdited = True
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnEnter(e As EventArgs)
            _editMode = True
            MyBase.OnEnter(e)
        End Sub

        ''' <summary>The Leave handlers run first (they may call ValidateText); typed text not yet read is then
        ''' validated before edit mode ends.</summary>
        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            If textEdited Then ValidateText()
            _editMode = False
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Enter AndAlso textEdited Then ValidateText()
        End Sub
    End Class

End Namespace
