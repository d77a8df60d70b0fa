''' <summary>
''' The meter step of the download and soft-setting pages. UC_Meter takes its mode.
''' </summary>
Public Class UC_Step12
    Inherits UserControl

    ''' <summary>
    ''' download and softsetting show the meter's user list; setup shows none.
    ''' </summary>
    Public Enum setMode
        download
        softsetting
        setup
    End Enum

End Class
