Option Strict On

Namespace preferences

    ''' <summary>
    ''' Preferences relating to whether to show all sites data
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ShowAllSitesDataOptions
        ''' <summary>
        ''' No explicit values, so HideAllSites is 0 and the default.
        ''' </summary>
        HideAllSites
        ShowAllSites
    End Enum

    Public Enum TempDisplayDataOptions
        Celsius = 0
        Fahrenheit = 1
    End Enum

    ''' <summary>
    ''' Preferences relating to whether user wants to create a message when a test is completed
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CreateMessageAfterTestDataOptions
        ''' <summary>
        ''' AlwaysPrompt is 0, so an unset preference prompts.
        ''' </summary>
        AlwaysPrompt
        NeverPrompt
    End Enum

    ''' <summary>
    ''' Preferences relating to whether to detach database on closing program
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DetachDatabaseOnCloseOptions
        ''' <summary>
        ''' AlwaysDetach is 0, so an unset preference detaches.
        ''' </summary>
        AlwaysDetach
        NeverDetach
        AlwaysPrompt
    End Enum

End Namespace
