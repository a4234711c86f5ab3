''' <summary>
''' The device the program plots: its Modbus slave ID and its processes, read from the data file
''' by the start.
''' </summary>
Public Class Device
    Public SlaveID As Byte
    ''' <summary>
    ''' Process objects, in the data file's order; after FormCheck only the ticked ones.
    ''' </summary>
    Public Processes As New ArrayList
End Class

''' <summary>
''' One measured value of the device: a holding register, plotted as a line named Name.
''' </summary>
Public Class Process
    Public Name As String
    Public Register As Integer
    Public LineColor As Color
End Class

''' <summary>
''' How the plot is shown.
''' </summary>
Public Class ViewMdl
    Public ExportEnabled As Boolean
End Class
