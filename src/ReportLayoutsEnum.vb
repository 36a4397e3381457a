''' <summary>
''' Report layout IDs, as passed in text to GetCompanyStartPosition, GetDateStartPosition and
''' GetFieldStartPosition and as a number to ExportToExcel.
''' </summary>
Public Enum ReportLayoutsEnum
    ''' <summary>
    ''' Each member has an explicit value, 0 to 14 with no gap, so moving a member keeps the number
    ''' ExportToExcel receives; a new layout needs an unused value, 15 or more.
    ''' </summary>
    SingleCompanySingleDateField_i_txn_d_txn_d = 0
    SingleCompanySingleDateField_txn_d_i_txn_f_txn_f = 1
    SingleCompanySingleDateField_txn_f_txn_f_i_txn_d_i_txn_d = 2
    SingleCompanySingleDateField_txn_d_txn_d_txn_f_txn_f_i = 3
    ''' <summary>
    ''' Members sharing a prefix are not grouped: SingleCompanyMultipleDateField is at 4, 12 and 13,
    ''' so no prefix can be read from a range of values.
    ''' </summary>
    SingleCompanyMultipleDateField_i_txn_f_txn_d_txn_d = 4
    ComboCompanyMultipleDateField_txn_f_txn_f_i = 5
    ComboCompanyMultipleDateField_txn_f_txn_d_txn_f_i = 6
    ComboCompanySingleDateField_i_txn_f_txn_f_txn_d_txn_d = 7
    ComboCompanySingleDateField_i_txn_d_txn_d_txn_f_txn_f = 8
    ComboCompanySingleDateField_txn_f_txn_f_txn_f_txn_d_txn_d_i = 9
    ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_i = 10
    ComboCompanySingleDateField_txn_f_txn_f_txn_d_txn_d_txn_f_txn_d_i_txn_f = 11
    SingleCompanyMultipleDateField_i_txn_f_i_txn_f_txn_d_txn_d = 12
    SingleCompanyMultipleDateField_i_txn_d_txn_d_txn_f_i_txn_f_txn_d_txn_d = 13
    ComboCompanySingleDateField_txn_f_txn_d_txn_f_txn_d_txn_f_txn_d_txn_f_txn_d_txn_f_txn_d_txn_f_i = 14
End Enum
