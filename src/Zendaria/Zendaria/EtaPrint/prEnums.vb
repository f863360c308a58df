' Turns numeric printer status codes into readable labels. The PrinterStatus enum names the codes
' 1 to 18, and GetPrinterStatus maps a raw code to spaced display text. The function takes a Byte
' rather than the enum, so under Option Strict an enum value needs an explicit conversion first.
' The enum and the Select Case are kept in step only by matching numbers.
Option Explicit On
Option Strict On
Namespace Zendaria.Zendaria.EtaPrint

    Public Module prEnums


        ''' <summary>
        ''' Values start at 1, and no member has the value 0.
        ''' </summary>
        Public Enum PrinterStatus
            Other = 1
            Unknown = 2
            Idle = 3
            Printing = 4
            WarmingUp = 5
            StoppedPrinting = 6
            Offline = 7
            Paused = 8
            ''' <summary>
            ''' Code 9 is named ErrorPr here, but its label is plain "Error".
            ''' </summary>
            ErrorPr = 9
            Busy = 10
            NotAvailable = 11
            Waiting = 12
            Processing = 13
            Initialization = 14
            PowerSave = 15
            PendingDeletion = 16
            IOActive = 17
            ManualFeed = 18
        End Enum


        Public Function GetPrinterStatus(ByVal PrinterStatusNum As Byte) As String

            Dim str As String

            Select Case PrinterStatusNum

                Case 1
                    str = "Other"

                Case 2
                    str = "Unknown"

                Case 3
                    str = "Idle"

                Case 4
                    str = "Printing"

                Case 5
                    ' Multi-word names get spaces in their labels, so 5 gives "Warming Up" and 17
                    ' gives "I/O Active".
                    str = "Warming Up"

                Case 6
                    str = "Stopped Printing"

                Case 7
                    str = "Offline"

                Case 8
                    str = "Paused"

                Case 9
                    str = "Error"

                Case 10
                    str = "Busy"

                Case 11
                    str = "Not Available"

                Case 12
                    str = "Waiting"

                Case 13
                    str = "Processing"

                Case 14
                    str = "Initialization"

                Case 15
                    str = "Power Save"

                Case 16
                    str = "Pending Deletion"

                Case 17
                    str = "I/O Active"

                Case 18
                    str = "Manual Feed"

                ' A code outside 1 to 18, including 0, returns an empty string instead of raising
                ' an error, so an empty result marks an unrecognised code.
                Case Else
                    str = ""

            End Select


            Return str

        End Function

    End Module

End Namespace
