Public Module modMain
    Public sDtQuery As String = "yyyy/MM/dd" 'text form of the program's dates
    Public sYearTag As String                'financial-year suffix of the transaction tables
    Public sUserId As String = Environment.UserName

    Sub Main()
        With Configuration.ConfigurationManager.AppSettings
            DBFunctions.dsnCompType = .Item("dsnCompType")
            DBFunctions.dsnCompStr = .Item("dsnCompStr")
            sYearTag = .Item("sYearTag")
        End With
        Application.Run(New OEUpdtDC_IXVOTIA)
    End Sub
End Module
