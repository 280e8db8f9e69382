Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports libCommon.moduleSysGeneral
Imports libCommon.moduleLibrary
Imports libCommon.moduleXML


Namespace XBRLDataTypes
  ''' <summary>
  ''' Base for item types that inherit their change notification instead of declaring their own
  ''' event.
  ''' </summary>
  Public Class xbrliItemType
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Called without an argument, the compiler supplies the calling member's name; the setters
    ''' here pass "value" explicitly, which binding clients match against the property name.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

  End Class

  ''' <summary>
  ''' Declares its own event rather than inheriting xbrliItemType, so it can be bound without the
  ''' base class.
  ''' </summary>
  Public Class xbrliStringItemType
    Implements INotifyPropertyChanged
    Public valid As Boolean
    Public myValue As String

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Simple string value that is bound to notifyPropertyChanged.
    ''' </summary>
    ''' <returns></returns>
    Public Property value As String
      Get
        Return myValue
      End Get
      Set(value As String)
        ' Null or empty input leaves the stored text unchanged and raises no event; only valid is
        ' cleared, so ToString shows "{missing}" and toObject returns Nothing.
        If String.IsNullOrEmpty(value) Then
          valid = False
          Exit Property
        End If
        If myValue <> value Then
          myValue = value
          valid = (value <> "")
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads a string value.
    ''' </summary>
    ''' <param name="newValue">A string value.</param>
    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    ''' <summary>
    ''' Returns the string value of the object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      If valid Then
        Return myValue
      Else
        Return "{missing}"
      End If
    End Function

    ''' <summary>
    ''' Returns the string value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Call to notify database object of property changes.
    ''' </summary>
    ''' <param name="propertyName"></param>
    Public Sub NotifyPropertyChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

  End Class

  ''' <summary>
  ''' String that cannot contain carriage returns, linefeeds or tabs, beginnning or ending with whitespace, or containing any sequence of multiple whitespace..
  ''' </summary>
  Public Class xbrliNormalizedStringItemType
    Implements INotifyPropertyChanged
    Public valid As Boolean
    Public myValue As String

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Simple string value that is bound to notifyPropertyChanged.
    ''' </summary>
    ''' <returns></returns>
    Public Property value As String
      Get
        Return myValue
      End Get
      Set(value As String)
        value = xmlNormalize(value)
        ' The check runs on the normalised text, so whatever xmlNormalize returns is what is
        ' tested and stored.
        If String.IsNullOrEmpty(value) Then
          valid = False
          Exit Property
        End If
        If myValue <> value Then
          myValue = value
          valid = (value <> "")
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads a string value.
    ''' </summary>
    ''' <param name="newValue">A string value.</param>
    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    ''' <summary>
    ''' Returns the string value of the object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      If valid Then
        Return myValue
      Else
        Return "{missing}"
      End If
    End Function

    ''' <summary>
    ''' Returns the string value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Call to notify database object of property changes.
    ''' </summary>
    ''' <param name="propertyName"></param>
    Public Sub NotifyPropertyChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

  End Class

  Public Class xbrliIntegerItemType
    Inherits xbrliItemType
    Public valid As Boolean
    Public myValue As Int32

    Public Property value As Int32
      Get
        Return myValue
      End Get
      Set(value As Int32)
        ' myValue starts at 0, so constructing with 0 skips this block, leaving valid False and
        ' raising no event.
        If myValue <> value Then
          myValue = value
          ' Zero is treated as missing, so toObject maps 0 to a database null.
          valid = (value <> 0)
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads an integer value.
    ''' </summary>
    ''' <param name="newValue">A integer value.</param>
    Public Sub New(Optional newValue As Int32 = Nothing)
      value = newValue
    End Sub

    ''' <summary>
    ''' Loads an integer value if possible and report results to caller.
    ''' </summary>
    ''' <param name="sValue">The input string to parse.</param>
    Public Sub New(sValue As String)
      ' VB passes the property ByRef by copying back after the call, so the setter runs first and
      ' its zero check is then overwritten by the TryParse result; a parsed "0" therefore ends
      ' valid here, though value = 0 through the setter would not.
      valid = Int32.TryParse(sValue, value)
    End Sub

    ''' <summary>
    ''' Allows for implicit casting of the object to its integer value.
    ''' </summary>
    ''' <param name="o">An integer item object.</param>
    Public Shared Widening Operator CType(o As xbrliIntegerItemType) As Int32
      ' The value is returned whether or not the object is valid; a Nothing operand throws
      ' NullReferenceException.
      Return o.value
    End Operator

    ''' <summary>
    ''' Returns the integer value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

  End Class

  ''' <summary>
  ''' Item type for a single magnitude decimal value.
  ''' </summary>
  Public Class xbrliSingleItemType
    Inherits xbrliItemType
    Public valid As Boolean
    ''' <summary>
    ''' stores the value of the object.
    ''' </summary>
    Public myValue As Single

    ''' <summary>
    ''' The decimal value of the object which defaults to zero, is bound to notifyPropertyChanged and caused the valid flag to be set to false if value is 0.
    ''' </summary>
    ''' <returns></returns>
    Public Property value As Single
      Get
        Return myValue
      End Get
      Set(value As Single)
        If myValue <> value Then
          myValue = value
          ' Zero is treated as missing, so toObject maps 0 to a database null.
          valid = (value <> 0)
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads a decimal value.
    ''' </summary>
    ''' <param name="newValue">A decimal value.</param>
    Public Sub New(Optional newValue As Single = Nothing)
      value = newValue
    End Sub

    ''' <summary>
    ''' Loads a decimal value if possible and report results to caller.
    ''' </summary>
    ''' <param name="sValue">The input string to parse.</param>
    Public Sub New(sValue As String)
      ' The setter runs on the copy-back first, then valid is replaced by the TryParse result, so
      ' a parsed "0" counts as valid here.
      valid = Single.TryParse(sValue, value)
    End Sub

    ''' <summary>
    ''' Returns the decimal value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

  End Class

  ''' <summary>
  ''' Item type for a decimal value.
  ''' </summary>
  Public Class xbrliDoubleItemType
    Inherits xbrliItemType
    Public valid As Boolean
    ''' <summary>
    ''' stores the value of the object.
    ''' </summary>
    Public myValue As Double

    ''' <summary>
    ''' The decimal value of the object which defaults to zero, is bound to notifyPropertyChanged and caused the valid flag to be set to false if value is 0.
    ''' </summary>
    ''' <returns></returns>
    Public Property value As Double
      Get
        Return myValue
      End Get
      Set(value As Double)
        If myValue <> value Then
          myValue = value
          ' Zero is treated as missing, so toObject maps 0 to a database null.
          valid = (value <> 0)
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads a decimal value.
    ''' </summary>
    ''' <param name="newValue">A decimal value.</param>
    Public Sub New(Optional newValue As Double = Nothing)
      value = newValue
    End Sub

    ''' <summary>
    ''' Loads a decimal value if possible and report results to caller.
    ''' </summary>
    ''' <param name="sValue">The input string to parse.</param>
    Public Sub New(sValue As String)
      ' The setter runs on the copy-back first, then valid is replaced by the TryParse result, so
      ' a parsed "0" counts as valid here.
      valid = Double.TryParse(sValue, value)
    End Sub

    ''' <summary>
    ''' Returns the decimal value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

  End Class

  Public Class xbrliBooleanItemType
    Inherits xbrliItemType
    Public valid As Boolean
    Public myValue As Boolean

    Public Property value As Boolean
      Get
        Return myValue
      End Get
      Set(value As Boolean)
        ' Any assigned Boolean, False included, is valid; the event is raised only on a change.
        valid = True
        If myValue <> value Then
          myValue = value
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads an Boolean value.
    ''' </summary>
    ''' <param name="bValue">A Boolean value.</param>
    Public Sub New(Optional bValue As Boolean = True)
      value = bValue
    End Sub

    ''' <summary>
    ''' Loads a Boolean value if possible and report results to caller.
    ''' </summary>
    ''' <param name="sValue">The input string to parse.</param>
    Public Sub New(sValue As String)
      valid = Boolean.TryParse(sValue, value)
    End Sub

    ''' <summary>
    ''' Loads a Boolean value if possible and report results to caller.
    ''' </summary>
    ''' <param name="oValue">The input value to parse.</param>
    Public Sub New(oValue As Object)
      ' The object is converted to a string for parsing, so only text reading True or False in any
      ' case is accepted; anything else leaves valid False.
      valid = Boolean.TryParse(oValue, value)
    End Sub

    ''' <summary>
    ''' Returns the boolean value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

  End Class

  Public Class xbrlCountryISOCode
    Inherits xbrliItemType

    Private valid As Boolean
    Private myValue As String

    Public Property value As String
      Get
        Return myValue
      End Get
      Set(value As String)
        ' Any two-character text is accepted and upper-cased, e.g. "us" becomes "US"; anything
        ' else, including Nothing, clears the stored value to "".
        If IsNothing(value) OrElse value.Length <> 2 Then
          myValue = ""
          valid = False
        Else
          myValue = value.ToUpper()
          valid = True
        End If
        ' The event is raised on every assignment, even when the value is unchanged.
        NotifyPropertyChanged("value")
      End Set
    End Property

    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

  End Class

  Public Class xbrlCountryCurrencyCode
    Inherits xbrliItemType

    Private valid As Boolean
    Private myValue As String

    Public Property value As String
      Get
        Return myValue
      End Get
      Set(value As String)
        ' Any three-character text is accepted and upper-cased, e.g. "usd" becomes "USD"; anything
        ' else, including Nothing, clears the stored value to "".
        If IsNothing(value) OrElse value.Length <> 3 Then
          myValue = ""
          valid = False
        Else
          myValue = value.ToUpper()
          valid = True
        End If
        NotifyPropertyChanged("value")
      End Set
    End Property

    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

  End Class

  Public Class deiLegalEntityIdentifierItemType
    Inherits xbrliItemType

    Private myLEI As String

    ''' <summary>
    ''' Stores an LEI.
    ''' </summary>
    Public Property LEI As String
      Get
        Return myLEI
      End Get
      Set(value As String)
        If myLEI <> value Then
          myLEI = value
          NotifyPropertyChanged("LEI")
        End If
      End Set
    End Property

    ''' <summary>
    ''' The four parts read fixed positions of a 20-character LEI (4 + 2 + 12 + 2), so each accessor
    ''' throws ArgumentOutOfRangeException while LEI is shorter, including the default "".
    ''' </summary>
    Public ReadOnly Property LOU As String
      Get
        Return LEI.Substring(0, 4)
      End Get
    End Property

    Public ReadOnly Property Reserved As String
      Get
        Return LEI.Substring(4, 2)
      End Get
    End Property

    Public ReadOnly Property EntityIdentifier As String
      Get
        Return LEI.Substring(6, 12)
      End Get
    End Property

    Public ReadOnly Property Checksum As String
      Get
        Return LEI.Substring(18, 2)
      End Get
    End Property

    Public Sub New(Optional newLEI As String = "")
      If IsNothing(newLEI) Then newLEI = ""
      LEI = newLEI
    End Sub

    ''' <summary>
    ''' Returns the LEI of the object or nothing if object is not verified.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If verified Then
        Return LEI
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' verified starts True and this class never changes it, so toObject returns the LEI as stored,
    ''' even "", unless a caller clears it.
    ''' </summary>
    Public verified As Boolean = True

  End Class

  ''' <summary>
  ''' Stores a date value.
  ''' </summary>
  Public Class xbrliDateItemType
    Inherits xbrliItemType
    Public valid As Boolean
    ''' <summary>
    ''' Bound to notifyPropertyChanged, determines validity.
    ''' </summary>
    Private _value As Date

    Public Shadows Property value As Date
      Get
        Return _value
      End Get
      Set(v As Date)
        _value = v
        ' Validity is judged only against nullDate; any other date counts as valid.
        If Object.Equals(_value, nullDate) Then
          valid = False
        Else
          valid = True
        End If
        NotifyPropertyChanged("value")
      End Set
    End Property

    Public Sub New(Optional newValue As Date = Nothing)
      ' Nothing for a Date is Date.MinValue, so the default and an explicit MinValue both map to
      ' nullDate.
      If newValue = Nothing Then
        value = nullDate
        Return
      End If
      value = newValue
    End Sub

    Public Sub New(newDateObject As Object)
      ' IsDate accepts Date values and strings convertible under the current culture; anything
      ' else, including Nothing, becomes nullDate.
      If IsDate(newDateObject) Then
        value = CDate(newDateObject)
      Else
        value = nullDate
      End If
    End Sub

    Public Overrides Function ToString() As String
      If valid Then
        ' The result is ISO text, e.g. 2023-03-31, and toObject hands this string to the database
        ' rather than the Date.
        Return _value.ToString("yyyy-MM-dd")
      End If
      Return ""
    End Function

    Public Function toObject() As Object
      If valid Then
        Return ToString()
      Else
        Return Nothing
      End If
    End Function

  End Class

  Public Class deiFiscalPeriodItemType
    Inherits xbrliItemType

    Public Property value As String
      Get
        If valid Then
          Return myValue
        End If
        Return ""
      End Get
      Set(value As String)
        ' Null or empty input clears valid and raises no event; the value getter then returns "".
        If String.IsNullOrEmpty(value) Then
          valid = False
          Exit Property
        End If
        ' Input is upper-cased before the lookup, so deiDefaultPeriods must hold upper-case
        ' entries for any value to match.
        value = value.ToUpper
        index = Array.IndexOf(deiDefaultPeriods, value)
        If index > -1 Then
          myValue = value
          valid = True
        Else
          valid = False
        End If
        NotifyPropertyChanged("value")
      End Set
    End Property

    ReadOnly Property title As String
      Get
        If valid Then
          ' The same index is used to read deiDefaultPeriodTitles, so that array must stay in the
          ' same order and length as deiDefaultPeriods.
          Return deiDefaultPeriodTitles(index)
        Else
          Return ""
        End If
      End Get
    End Property

    ''' <summary>
    ''' Loads an enumeration value then optionally sends it to the consturctor to load a specific value.
    ''' </summary>
    ''' <param name="newValue"></param>
    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    ''' <summary>
    ''' Returns the string representation of the object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      Return value
    End Function

    Public Function toObject() As Object
      If valid Then
        Return value
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Compares the values.
    ''' </summary>
    ''' <param name="s">The string to compare to.</param>
    ''' <returns></returns>
    Public Function equalsString(s As String) As Boolean
      ' An invalid period never equals anything; a match must equal the stored upper-case text.
      Return valid AndAlso value = s
    End Function

    ''' <summary>
    ''' Set to true if the value is one of the known fiscal periods.
    ''' </summary>
    Public valid As Boolean
    Private myValue As String
    Private index As Int32
  End Class

  Public Class xbrliGYearItemType
    Inherits xbrliItemType
    Public valid As Boolean
    Public year As Int32

    Public Shadows Property value As String
      Get
        If valid Then
          Return year.ToString
        End If
        Return ""
      End Get
      Set(value As String)
        ' Any Int32 is accepted as a year; on failure TryParse leaves year at 0.
        valid = Int32.TryParse(value, year)
        NotifyPropertyChanged("value")
      End Set
    End Property

    ''' <summary>
    ''' Loads a gYear value.
    ''' </summary>
    ''' <param name="value">A string value.</param>
    Public Sub New(value As Object)
      ' ToString is called directly, so a Nothing argument throws NullReferenceException.
      Me.value = value.ToString
    End Sub

    ''' <summary>
    ''' Loads a gYear value.
    ''' </summary>
    ''' <param name="newValue">A string value.</param>
    Public Sub New(newValue As String)
      value = newValue
    End Sub

    ''' <summary>
    ''' Loads a gYear value.
    ''' </summary>
    ''' <param name="newValue">An integer year value.</param>
    Public Sub New(newValue As Int32)
      year = newValue
      valid = True
    End Sub

  End Class

  Public Class xbrliGMonthDayItemType
    Inherits xbrliItemType
    Public valid As Boolean
    Public month As Int32
    Public day As Int32

    Public Shadows Property value As String
      Get
        If valid Then
          ' Numbers are not zero-padded: month 3 and day 5 give "--3-5".
          Return "--" & month.ToString & "-" & day.ToString
        End If
        Return ""
      End Get
      Set(value As String)
        Dim m As Int32 = 0
        Dim d As Int32 = 0

        If IsNothing(value) Then value = ""
        ' Splitting "--12-31" on "-" gives "", "", "12", "31", so the standard gMonthDay form
        ' yields exactly four parts; any other shape is rejected.
        Dim temp As String() = value.Trim.Split("-")
        valid = False
        If temp.Count = 4 Then
          If Int32.TryParse(temp(2), m) Then month = m
          If Int32.TryParse(temp(3), d) Then day = d
          ' The pair is checked as a real date in 2018, so the day must exist in that month, e.g.
          ' "--04-31" fails.
          If IsDate("2018-" & m.ToString & "-" & d.ToString) Then
            month = m
            day = d
            valid = True
          End If
        Else
          valid = False
        End If
        NotifyPropertyChanged("value")
      End Set
    End Property

    ''' <summary>
    ''' Loads a gMonthDay value.
    ''' </summary>
    ''' <param name="newSGMonthDayItemType">A string value.</param>
    Public Sub New(Optional newSGMonthDayItemType As String = "")
      value = newSGMonthDayItemType
    End Sub

    ''' <summary>
    ''' Loads an integer value if possible and report results to caller.
    ''' </summary>
    ''' <param name="newMonth">An integer value forr month.</param>
    ''' <param name="newDay">An integer value forr day.</param>
    Public Sub New(newMonth As Int32, newDay As Int32)
      ' The numbers are built into gMonthDay text and parsed by the setter, e.g. 12 and 31 become
      ' "--12-31", so both constructors share one validation path.
      value = "--" & newMonth.ToString & "-" & newDay.ToString
    End Sub

    ''' <summary>
    ''' d is left unchanged whenever False is returned.
    ''' </summary>
    Public Overloads Shared Function tryGetDate(item As xbrliGMonthDayItemType, year As Int32, ByRef d As Nullable(Of Date)) As Boolean
      If Not item.valid Then Return False
      ' Years outside 1000 to 3000, as judged by between, are rejected before a Date is built.
      If Not between(year, 1000, 3000) Then Return False
      ' Valid requires the month and day to exist in 2018, which is not a leap year, so the same
      ' pair exists in every year and this constructor cannot throw for it unless month or day
      ' were written directly afterwards.
      d = New Date(year, item.month, item.day)
      Return True
    End Function

    Public Overrides Function ToString() As String
      Return value
    End Function

    Public Function toObject() As Object
      If valid Then
        Return value
      Else
        Return Nothing
      End If
    End Function
  End Class

  ''' <summary>
  ''' Handles and masks a number into a nine digit value.
  ''' </summary>
  Public Class deiNineDigitItemType
    Inherits xbrliItemType
    Private valid As Boolean
    Private myValue As Int32
    Public Const mask As String = "000000000"

    Public Shadows Property value As Int32
      Get
        Return myValue
      End Get
      Set(value As Int32)
        ' Anything outside 0 to 999999999 is stored as 0 and marked invalid, so value never holds
        ' more than nine digits.
        If Not between(value, 0, 999999999) Then
          myValue = 0
          valid = False
        Else
          myValue = value
          valid = True
        End If
        NotifyPropertyChanged("value")
      End Set
    End Property

    ''' <summary>
    ''' Loads a nine digit value.
    ''' </summary>
    ''' <param name="newValue">A string value.</param>
    Public Sub New(Optional newValue As String = "")
      ' The setter runs on the copy-back and marks a failed parse's 0 as valid, since 0 is in
      ' range; clearing valid afterwards is what marks unparsable text invalid.
      If Not Int32.TryParse(newValue, value) Then
        valid = False
      End If
    End Sub

    ''' <summary>
    ''' Loads a nine digit value if possible and report results to caller.
    ''' </summary>
    ''' <param name="newValue">The input string to parse.</param>
    Public Sub New(newValue As Int32)
      value = newValue
      If Not between(value, 0, 999999999) Then
        ' Assigning Nothing stores 0 through the setter, which marks 0 valid, so valid must be
        ' cleared after this line, not before.
        value = Nothing
        valid = False
      End If
    End Sub

    ''' <summary>
    ''' Returns the value converted to a string (without leadinng zeros if necessary), when assigned to a string variable.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      ' Padding keeps leading zeros, e.g. 1234 gives "000001234".
      Return value.ToString(mask)
    End Function

    ''' <summary>
    ''' Returns the string value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return ToString()
      Else
        Return Nothing
      End If
    End Function
  End Class

  Public Class xbrlCikNumberItemType
    Inherits xbrliItemType
    Public Const mask As String = "0000000000"
    Private valid As Boolean
    Private myValue As String

    Public Shadows Property value As String
      Get
        Return myValue
      End Get
      Set(value As String)
        myValue = value
        Dim i As Int32 = 0
        ' Only parseability is checked; toObject returns the text exactly as given, so "00123"
        ' keeps its leading zeros.
        valid = Int32.TryParse(myValue, i)
        NotifyPropertyChanged("value")
      End Set
    End Property

    ''' <summary>
    ''' Loads a string value.
    ''' </summary>
    ''' <param name="newValue">A string value.</param>
    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    ''' <summary>
    ''' Loads an integer value if possible and report results to caller.
    ''' </summary>
    ''' <param name="newValue">An integer value.</param>
    Public Sub New(newValue As Int32)
      value = newValue.ToString
    End Sub

    Public Function toObject() As Object
      If valid Then
        Return value
      Else
        Return Nothing
      End If
    End Function

  End Class

  ''' <summary>
  ''' Class for storing the 9 digits of a US state's employer identification number (EIN) and validating the number.
  ''' </summary>
  Public Class xbrlStateEINItemType
    Inherits xbrliItemType
    Private _value As Int32

    ''' <summary>
    ''' The format of the 9 character identification number.
    ''' </summary>
    Public Const mask As String = "00-00000000"

    ''' <summary>
    ''' Returns the 2 character alphabetic (AA-ZZ) state code for the Authority issuing the number.
    ''' </summary>
    ''' <returns></returns>
    Public Property stateCode As String
      Get
        Return _stateCode
      End Get
      Set(value As String)
        _stateCode = value
      End Set
    End Property
    Private _stateCode As String

    ''' <summary>
    ''' Set to true if the number is valid and the value should be used.
    ''' </summary>
    ''' <returns></returns>
    Public Property valid As Boolean
      Get
        Return _valid
      End Get
      Set(value As Boolean)
        _valid = value
      End Set
    End Property
    Private _valid As Boolean

    ''' <summary>
    ''' An integer used to store the 9 digit number.
    ''' </summary>
    ''' <returns></returns>
    Public Shadows Property value As Int32
      Get
        Return _value
      End Get
      Set(value As Int32)
        _value = value
        NotifyPropertyChanged("value")
      End Set
    End Property

    ''' <summary>
    ''' Loads the object with an empty value.
    ''' </summary>
    Public Sub New()
      ' The -1 sentinel marks no number; valid stays False until a constructor that validates sets
      ' it.
      stateCode = ""
      value = -1
    End Sub

    ''' <summary>
    ''' Loads the object with the information if its valid, then stores that value.
    ''' </summary>
    ''' <param name="stateCode">The abbreviation for the authority issuing the ID number.</param>
    ''' <param name="sEin">The 9 digit ID number.</param>
    Public Sub New(stateCode As String, sEin As String)
      valid = isValid(stateCode, sEin)
      Me.stateCode = stateCode
      If Not Int32.TryParse(sEin, value) Then value = -1
    End Sub

    Public Sub New(stateCodeAndValue As String)
      valid = isValid(stateCodeAndValue)
      If valid Then
        ' The first two characters are the state code and the rest the number, e.g. "NY123456789"
        ' gives "NY" and 123456789.
        stateCode = stateCodeAndValue.Substring(0, 2)
        value = Int32.Parse(stateCodeAndValue.Substring(2))
      End If
    End Sub

    ''' <summary>
    ''' Taking Object makes Length and substring late-bound calls resolved at run time.
    ''' </summary>
    Private Shared Function isValid(stateCodeAndValue As Object) As Boolean
      Return between(stateCodeAndValue.Length, 3, 11) AndAlso
        isValid(stateCodeAndValue.substring(0, 2), stateCodeAndValue.substring(2))
    End Function

    Private Shared Function isValid(stateCode As String, sEin As String) As Boolean
      Dim iEin As Int32
      Return stateCode Like "[A-Za-z][A-Za-z]" AndAlso Int32.TryParse(sEin, iEin) AndAlso between(iEin, 0, 999999999)
    End Function

    ''' <summary>
    ''' Returns the string value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return ToString()
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Returns the string formatted number with preceeding zeros if value is valid and null if invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      If valid Then
        ' The number is padded to nine digits after the state code, e.g. "NY" and 1234567 give
        ' "NY001234567".
        Return stateCode & value.ToString("000000000")
      Else
        Return Nothing
      End If
    End Function
  End Class

  ''' <summary>
  ''' Handles and masks a number into a 11 digit US government Taxpayer ID number.  Sets valid flag if number follows standard format.
  ''' </summary>
  Public Class xbrlSocialSecurityNumberItemType
    Inherits xbrliItemType
    Private _value As Int32 = -1

    ''' <summary>
    ''' The mask for formatting a complete eleven digit number.
    ''' </summary>
    Public Const mask As String = "000-00-00000"

    ''' <summary>
    ''' Validity is computed from value on every read and never stored, so it cannot drift from the
    ''' number.
    ''' </summary>
    Public ReadOnly Property valid As Boolean
      Get
        Return isValid(value)
      End Get
    End Property

    Public Shadows Property value As Int32
      Get
        Return _value
      End Get
      Set(value As Int32)
        _value = value
        NotifyPropertyChanged("value")
      End Set
    End Property

    ''' <summary>
    ''' Loads the object with an empty value.
    ''' </summary>
    Public Sub New()
      value = -1
    End Sub

    ''' <summary>
    ''' Loads an integer value if possible and report results to caller.
    ''' </summary>
    ''' <param name="value">The input integer to load.</param>
    Public Sub New(value As Int32)
      Me.value = value
    End Sub

    ''' <summary>
    ''' Loads a Social Security number if possible and validates it.
    ''' </summary>
    ''' <param name="sValue">The input string to parse.</param>
    Public Sub New(sValue As String)
      value = toInteger(sValue)
    End Sub

    ''' <summary>
    ''' Parses the digits of the string and returns the value if valid or negative 1 if it is not a valid number.
    ''' </summary>
    ''' <param name="s">The input numeric string to parse.</param>
    ''' <returns></returns>
    Public Shared Function toInteger(s As String) As Int32
      Dim n As Int32 = -1
      ' Only the string returned by getNumbers is parsed; a parse failure or a number failing
      ' isValid gives -1.
      s = getNumbers(s)
      If Int32.TryParse(s, n) Then
        If Not isValid(n) Then n = -1
      Else
        n = -1
      End If
      Return n
    End Function

    ''' <summary>
    ''' Gets the valid flag.
    ''' </summary>
    ''' <param name="value">The value to check.</param>
    Public Shared Function isValid(value As Int32)
      ' -1 is the sentinel for "no number", which is why the constructors and toInteger fall back
      ' to it.
      Return (value <> -1) AndAlso between(value, 0, 999999999)
    End Function

    ''' <summary>
    ''' Returns the string value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return ToString()
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Returns the string formatted in the appropriate social security number structure.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function tostring() As String
      ' Nine digits are grouped as 3-2-4, e.g. 123456789 gives "123-45-6789"; toObject keeps the
      ' -1 sentinel from being formatted.
      Return value.ToString("000-00-0000")
    End Function

  End Class

  ''' <summary>
  ''' A plain holder with no validation and no change notification.
  ''' </summary>
  Public Class deiSubmissionTypeItemType

    Public Property submissionType As String
      Get
        Return mySubmissionType
      End Get
      Set(value As String)
        mySubmissionType = value
      End Set
    End Property

    ''' <summary>
    ''' Loads an enumeration value then optionally sends it to the consturctor to load a specific value.
    ''' </summary>
    ''' <param name="newSubmissionType"></param>
    Public Sub New(Optional newSubmissionType As String = "")
      submissionType = newSubmissionType
    End Sub

    ''' <summary>
    ''' Returns the string representation of the object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      Return mySubmissionType
    End Function

    Private mySubmissionType As String

  End Class

  Public Class xbrlYesNoItemType
    Inherits xbrliItemType
    Public valid As Boolean
    Private yes As Boolean

    Public Shadows Property value As String
      Get
        Return ToString()
      End Get
      Set(value As String)
        If IsNothing(value) Then value = ""

        ' Matching ignores case; text other than yes or no clears valid but keeps the previous
        ' answer.
        Select Case value.ToLower
          Case "yes"
            yes = True
            valid = True
          Case "no"
            yes = False
            valid = True
          Case Else
            valid = False
        End Select
        NotifyPropertyChanged("value")
      End Set
    End Property

    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    ''' <summary>
    ''' This path bypasses the setter, so no change event is raised.
    ''' </summary>
    Public Sub New(newYes As Boolean)
      yes = newYes
      valid = True
    End Sub

    ''' <summary>
    ''' The stored answer is returned whether or not the object is valid; an invalid object converts
    ''' to its last answer, initially False.
    ''' </summary>
    Public Shared Widening Operator CType(o As xbrlYesNoItemType) As Boolean
      Return o.yes
    End Operator

    ''' <summary>
    ''' A Boolean always yields a valid object.
    ''' </summary>
    Public Shared Narrowing Operator CType(b As Boolean) As xbrlYesNoItemType
      Return New xbrlYesNoItemType(b)
    End Operator

    ''' <summary>
    ''' Returns the yes or no value of the object or an empty string if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function tostring() As String
      If valid Then
        Return IIf(yes, "Yes", "No")
      Else
        Return ""
      End If
    End Function

    Public Function toObject() As Object
      If valid Then
        Return ToString()
      Else
        Return Nothing
      End If
    End Function
  End Class

  Public Class xbrlUriItemType
    Inherits xbrliItemType

    Private valid As Boolean
    Private _value As String

    Public Shadows Property value As String
      Get
        Return _value
      End Get
      Set(value As String)
        ' Only well-formed absolute URIs are stored; anything else keeps the previous value, yet
        ' the change event is still raised.
        If Uri.IsWellFormedUriString(value, UriKind.Absolute) Then
          _value = value
        End If
        NotifyPropertyChanged("value")
      End Set
    End Property

    Public Sub New(Optional newValue As String = "")
      ' valid is set here and nothing in this class changes it, so toObject returns whatever value
      ' holds, Nothing if no well-formed URI was ever set.
      valid = True
      value = newValue
    End Sub

    Public Function toObject() As Object
      If valid Then
        Return value
      Else
        Return Nothing
      End If
    End Function

    Public Overrides Function ToString() As String
      Return value
    End Function
  End Class

  Public Class nonnumTextBlockItemType
    Implements INotifyPropertyChanged
    Public valid As Boolean
    Public myValue As String

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Simple string value that is bound to notifyPropertyChanged.
    ''' </summary>
    ''' <returns></returns>
    Public Property value As String
      Get
        Return myValue
      End Get
      Set(value As String)
        ' Null or empty input leaves the stored text unchanged and raises no event; only valid is
        ' cleared.
        If String.IsNullOrEmpty(value) Then
          valid = False
          Exit Property
        End If
        If myValue <> value Then
          myValue = value
          valid = (value <> "")
          NotifyPropertyChanged("value")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Loads a string value.
    ''' </summary>
    ''' <param name="newValue">A string value.</param>
    Public Sub New(Optional newValue As String = "")
      value = newValue
    End Sub

    ''' <summary>
    ''' Returns the string value of the object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
      If valid Then
        Return myValue
      Else
        Return "{missing}"
      End If
    End Function

    ''' <summary>
    ''' Returns the string value of the object or nothing if object is invalid.
    ''' </summary>
    ''' <returns></returns>
    Public Function toObject() As Object
      If valid Then
        Return myValue
      Else
        Return Nothing
      End If
    End Function

    ''' <summary>
    ''' Call to notify database object of property changes.
    ''' </summary>
    ''' <param name="propertyName"></param>
    Public Sub NotifyPropertyChanged(<CallerMemberName()> Optional propertyName As String = Nothing)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

  End Class


End Namespace
