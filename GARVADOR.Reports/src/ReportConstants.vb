''' <summary>
''' Lists every report the program can produce, and gives each a fixed integer code, with None = 0
''' meaning no report is chosen. The values are set explicitly and skip 26, so any stored or
''' passed-in code must match these numbers rather than the order of the members.
''' </summary>
Public Class ReportConstants
    Public Enum Reports
        ''' <summary>No report chosen.</summary>
        None = 0
        CILR = 1
        ConsumerSummary = 2
        RSA704 = 3
        Services = 4
        BFSReport = 5
        BFSMonthlyReport = 6
        NYVESIDPartII = 7
        MIDataCompilation = 8
        GeoClientProfile = 9
        WorkLogReport = 10
        QCReport = 11
        P2PFormIV = 12
        UnduplicatedPeopleServed = 13
        ParentMatches = 14
        P2PSummary = 15
        FLVRMonthly = 16
        PeopleReport = 17
        RSATitleVIIChapter2 = 18
        RSATitleVIIChapter2Detail = 19
        SDBilling = 20
        NYACCESDetail = 21
        P2PSpreadsheet = 22
		SDSpecialist = 23
        P2PNewSupportParents = 24
        MIQtrReport = 25
        SDHIVServiceReport = 27
    End Enum
End Class
