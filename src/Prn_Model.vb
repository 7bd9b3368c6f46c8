''' <summary>
''' The printer's model and firmware as Form1.setPrnModel reads them from the ~HI reply.
''' </summary>
Public Structure Prn_Model
    Public Model As String
    Public Firmware As String
    Public Series As String
    Public Type As String
End Structure
