' Stand-in for Excel's object model, not Excel itself (see Application.vb). This file: the Xl*
' enumerations that Conciliar Banco names, with Excel's values.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlDirection
        xlUp = -4162
    End Enum

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlSortOrder
        xlAscending = 1
    End Enum

    Public Enum XlSortDataOption
        xlSortNormal = 0
    End Enum

    Public Enum XlYesNoGuess
        xlYes = 1
        xlNo = 2
    End Enum

    Public Enum XlSortOrientation
        xlSortColumns = 1
        xlSortRows = 2
    End Enum

    Public Enum XlSortMethod
        xlPinYin = 1
    End Enum

    Public Enum XlAutoFilterOperator
        xlAnd = 1
    End Enum

End Namespace
