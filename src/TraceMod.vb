''' <summary>
''' An enumerated type containing the supported languages for ACT!.  Note that 
''' these names are the same as what ACT! displays to the user.   We need these
''' enumerations for version checking.
''' </summary>
Public Enum enumActVersion
    ''' <summary>
    ''' Values are implicit positions, German 0 to Spanish 4; reordering changes them.
    ''' </summary>
    German
    US
    Dutch
    French
    Spanish
End Enum

''' <summary>
''' Paths used in LinkToACT.
''' </summary>
Public Enum enumPath
    Attachments
    Backup
    Layouts
    Queries
    Reports
    Templates
    PAD
    InstallPath
End Enum

''' <summary>
''' Implicit values run 0 to 19; append new names last so existing numbers stay fixed.
''' </summary>
Public Enum enumNames
    ContactDetailView
    ContactDetailToolBar
    ContactListView
    ContactListToolBar
    GroupDetailView
    GroupDetailToolBar
    GroupListView
    GroupListToolBar
    CompanyDetailView
    CompanyDetailToolBar
    CompanyListView
    CompanyListToolBar
    OpportunityToolBar
    OpportunityView
    TaskView
    TaskToolBar
    CalendarView
    CalendarToolBar
    CockpitToolBar
    OpportunityDetailToolBar
End Enum
