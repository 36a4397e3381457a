' Holds fixed display strings for format options in two nested tables, each exposed through
' read-only instance properties, so callers create a Table1 or Table3 instance and read a property
' by name. Table1 returns its Frequency enum member names, while Table3 maps one-letter FREQUENCY
' and UNIT codes to labels, symbols or empty text.
Imports System.io

Public Class ClassFMTOption
    Public Class Table1
        Public Enum Frequency
            DAY
            WEEK
            MONTH
            QUARTER
            YEAR
        End Enum
        ''' <summary>
        ''' Each getter returns the name of the matching Frequency member. Enum names are already
        ''' upper case, so ToUpper leaves them unchanged; for example, Frequency.QUARTER gives
        ''' "QUARTER".
        ''' </summary>
        Public ReadOnly Property Frequency_DAY() As String
            Get
                Return Frequency.DAY.ToString.ToUpper
            End Get
        End Property
        Public ReadOnly Property Frequency_WEEK() As String
            Get
                Return Frequency.WEEK.ToString.ToUpper
            End Get
        End Property
        Public ReadOnly Property Frequency_MONTH() As String
            Get
                Return Frequency.MONTH.ToString.ToUpper
            End Get
        End Property
        Public ReadOnly Property Frequency_QUARTER() As String
            Get
                Return Frequency.QUARTER.ToString.ToUpper
            End Get
        End Property
        Public ReadOnly Property Frequency_YEAR() As String
            Get
                Return Frequency.YEAR.ToString.ToUpper
            End Get
        End Property
    End Class
    Public Class Table3
        ''' <summary>
        ''' FREQUENCY and UNIT both declare M and NA, but they are separate enums, so references
        ''' must be qualified as FREQUENCY.M or UNIT.M.
        ''' </summary>
        Public Enum FREQUENCY
            S
            F
            L
            A
            I
            M
            X
            D
            B
            NA
        End Enum
        Public Enum UNIT
            U
            T
            M
            B
            NA
            Percent
            C
            NO

        End Enum
        ''' <summary>
        ''' These getters return fixed literals and never read the enums above, so the pairing with
        ''' FREQUENCY is by name only. Case is mixed: "SUM", "FIRST" and "LAST" are upper case while
        ''' "Average", "Min" and "Max" are not, so exact string comparisons must match each
        ''' spelling.
        ''' </summary>
        Public ReadOnly Property FREQUENCY_S() As String
            Get
                Return "SUM"
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_F() As String
            Get
                Return "FIRST"
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_L() As String
            Get
                Return "LAST"
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_A() As String
            Get
                Return "Average"
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_I() As String
            Get
                Return "Min"
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_M() As String
            Get
                Return "Max"
            End Get
        End Property
        ''' <summary>
        ''' X, D and B give empty text, unlike NA, which gives "-".
        ''' </summary>
        Public ReadOnly Property FREQUENCY_X() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_D() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_B() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property FREQUENCY_NA() As String
            Get
                Return "-"
            End Get
        End Property
        ''' <summary>
        ''' Every UNIT getter returns empty text except UNIT_Percent, which returns "%", so only
        ''' that unit yields a visible symbol.
        ''' </summary>
        Public ReadOnly Property UNIT_U() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property UNIT_T() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property UNIT_M() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property UNIT_B() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property UNIT_NA() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property UNIT_Percent() As String
            Get
                Return "%"
            End Get
        End Property
        Public ReadOnly Property UNIT_C() As String
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property UNIT_NO() As String
            Get
                Return ""
            End Get
        End Property
    End Class

End Class
