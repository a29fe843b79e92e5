' Stand-in for DotNetBar (DevComponents.Editors, DevComponents.Editors.DateTimeAdv) on plain Windows Forms: number and date inputs.

Namespace DevComponents.Editors

    Public Enum eDateTimePickerFormat
        [Long] = 1
        [Short] = 2
        Time = 4
        Custom = 8
    End Enum
    Public Enum eHorizontalAlignment
        Left
        Center
        Right
    End Enum

    Public Class InputButtonSettings
        Friend Changed As Action
        Private _Visible As Boolean
        Public Property Shortcut As eShortcut

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                _Visible = value
                If Changed IsNot Nothing Then Changed()
            End Set
        End Property
    End Class

    ' An integer NumericUpDown whose Value is clamped to MinValue..MaxValue.
    Public Class IntegerInput
        Inherits NumericUpDown
        Public Property BackgroundStyle As New ElementStyle
        Public ReadOnly Property ButtonFreeText As New InputButtonSettings
        ''' <summary>
        ''' InputHorizontalAlignment is only stored here and never applied to the text, whereas
        ''' DotNetBar aligns the input text with it.
        ''' </summary>
        Public Property InputHorizontalAlignment As eHorizontalAlignment
        ''' <summary>
        ''' ShowUpDown is only stored; the inherited NumericUpDown spin buttons stay shown whatever
        ''' it holds, whereas in DotNetBar it shows or hides the up-down button.
        ''' </summary>
        Public Property ShowUpDown As Boolean

        Public Shadows Property Value As Integer
            Get
                Return CInt(MyBase.Value)
            End Get
            Set(ByVal value As Integer)
                MyBase.Value = Math.Max(Minimum, Math.Min(Maximum, value))
            End Set
        End Property

        Public Property MinValue As Integer
            Get
                Return CInt(Minimum)
            End Get
            Set(ByVal value As Integer)
                Minimum = value
            End Set
        End Property

        Public Property MaxValue As Integer
            Get
                Return CInt(Maximum)
            End Get
            Set(ByVal value As Integer)
                Maximum = value
            End Set
        End Property
    End Class

    Public Class ComboItem
        Inherits Component
        Public Property Text As String
    End Class

    Public Class MonthCalendarSettings
        ''' <summary>
        ''' These marked dates and days are only stored; the drop-down calendar of the inherited
        ''' DateTimePicker never shows them, unlike DotNetBar, which marks them in its calendar.
        ''' </summary>
        Public Property AnnuallyMarkedDates As Date()
        Public Property MarkedDates As Date()
        Public Property MonthlyMarkedDates As Date()
        Public Property WeeklyMarkedDays As DayOfWeek()
        Public Property BackgroundStyle As New ElementStyle
        Public Property CommandsBackgroundStyle As New ElementStyle
        Public Property NavigationBackgroundStyle As New ElementStyle
        Public Property ClearButtonVisible As Boolean
        Public Property TodayButtonVisible As Boolean
        Public Property DisplayMonth As Date
        Public Property FirstDayOfWeek As DayOfWeek
    End Class

End Namespace

Namespace DevComponents.Editors.DateTimeAdv

    ' A DateTimePicker that can hold "no date" (ValueObject = Nothing), shown blank.
    Public Class DateTimeInput
        Inherits DateTimePicker
        Implements ISupportInitialize
        Private _Empty As Boolean, _Format As eDateTimePickerFormat = eDateTimePickerFormat.Short, _Custom As String

        Public Sub New()
            MyBase.Format = DateTimePickerFormat.Short
        End Sub

        Public Property AutoAdvance As Boolean
        Public Property AutoOffFreeTextEntry As Boolean
        Public Property BackgroundStyle As New ElementStyle
        Public ReadOnly Property ButtonDropDown As New InputButtonSettings
        Public ReadOnly Property MonthCalendar As New MonthCalendarSettings
        Public Property Style As eDotNetBarStyle

        Public Shadows Property Format As eDateTimePickerFormat
            Get
                Return _Format
            End Get
            Set(ByVal value As eDateTimePickerFormat)
                _Format = value
                If Not _Empty Then MyBase.Format = CType(value, DateTimePickerFormat)
            End Set
        End Property

        Public Shadows Property CustomFormat As String
            Get
                Return _Custom
            End Get
            Set(ByVal value As String)
                _Custom = value
                If Not _Empty Then MyBase.CustomFormat = value
            End Set
        End Property

        Public Shadows Property Value As Date
            Get
                Return MyBase.Value
            End Get
            Set(ByVal value As Date)
                SetEmpty(False) : MyBase.Value = value
            End Set
        End Property

        Public Property ValueObject As Object
            Get
                Return If(_Empty, Nothing, CObj(MyBase.Value))
            End Get
            Set(ByVal value As Object)
                Dim Was = _Empty
                If value Is Nothing Then
                    If Not Was Then SetEmpty(True) : OnValueChanged(EventArgs.Empty)
                Else
                    SetEmpty(False)
                    If Was AndAlso MyBase.Value = CDate(value) Then OnValueChanged(EventArgs.Empty) Else MyBase.Value = CDate(value)
                End If
            End Set
        End Property

        Private Sub SetEmpty(ByVal e As Boolean)
            _Empty = e
            MyBase.Format = If(e, DateTimePickerFormat.Custom, CType(_Format, DateTimePickerFormat))
            MyBase.CustomFormat = If(e, " ", _Custom)
        End Sub

        ' A date picked by the user ends the empty state.
        Protected Overrides Sub OnCloseUp(ByVal e As EventArgs)
            If _Empty Then SetEmpty(False) : OnValueChanged(e)
            MyBase.OnCloseUp(e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
