Imports System.Printing

''' <summary>
''' Definitions shared by the queue manager: the test switch and the records it keeps for the
''' jobs of the print queue and the titles built from them.
''' </summary>
Public Module ModUtility

    ' Set only for a separate base test; the window title then says so.
    Public bTestMod As Boolean = False

    ''' <summary>
    ''' One job of the print queue, as GetJobs reads it.
    ''' </summary>
    Public Structure aJobdata
        Dim JobID As Integer
        Dim JobInQ As PrintSystemJobInfo
        Dim JobName As String
        ' Layers of this job still to print.
        Dim Countdown As Integer
        ' LAYER_UNKNOWN, LAYER_1_WHITE, LAYER_1_COLOR or LAYER_2_COLOR.
        Dim Layer As Integer
        Dim ImageName As String
    End Structure

    ''' <summary>
    ''' One title of the job list: its white and color jobs (indexes into the job array, -1 for
    ''' none) and what is printed of it.
    ''' </summary>
    Public Structure Title
        Dim ColorJob As Integer
        Dim WhiteJob As Integer
        Dim NumCopies As Integer
        Dim ImageTitle As String
        Dim rapid2ndColor As Boolean
        ' One of the SHIRT_STATUS_* stages.
        Dim ShirtStatus As Integer
    End Structure

End Module
