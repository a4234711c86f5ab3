Imports System.Drawing
Imports System.Windows.Forms
Imports XYChartNet
Imports Xunit

''' <summary>
''' A shown form holding one XYChartNETCtl (docked to fill it), for the chart tests; run them under
''' Xvfb. Pump lets queued paints and timers run. The control reports errors in message boxes:
''' any that opens while the form lives is closed (or given to Answer) and its caption and text
''' kept in Dialogs, so a test can check there was none. Classes using it join the "Chart"
''' collection, which runs its tests one at a time.
''' </summary>
Public Class ChartForm
    Inherits Form

    Public ReadOnly Chart As XYChartNETCtl
    Public ReadOnly Dialogs As New List(Of String)
    ''' <summary>When set, a dialog is handed to it to be answered, instead of being closed.</summary>
    Public Answer As Action(Of Form)
    Private WithEvents Watch As New Timer With {.Interval = 50}

    Public Sub New(Optional ByVal width As Integer = 600, Optional ByVal height As Integer = 400)
        ' Started first, so a message box from the control's constructor is caught too.
        Watch.Start()
        Chart = New XYChartNETCtl With {.Dock = DockStyle.Fill}
        ClientSize = New Size(width, height)
        Controls.Add(Chart)
        Show()
        Pump()
    End Sub

    ''' <summary>Runs the message loop for the given time.</summary>
    Public Sub Pump(Optional ByVal ms As Integer = 200)
        Dim stopAt As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < stopAt
    End Sub

    ''' <summary>
    ''' Turns Y stacking on with one stack for each count given, holding that many Y scales in
    ''' turn, and an equal share of the height each. The control has no public switch for it, so the fields
    ''' its layout reads are set, and a vertical scroll bar is added for each stack.
    ''' </summary>
    Public Sub StackY(ByVal ParamArray numYScales() As Integer)
        Const Inst As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim t As Type = GetType(XYChartNETCtl)
        t.GetField("m_YStacking", Inst).SetValue(Chart, True)
        t.GetField("m_NumYStacks", Inst).SetValue(Chart, numYScales.Length)
        t.GetMethod("AddVScrollControlArray", Inst).Invoke(Chart, Nothing)
        Dim stacks = CType(t.GetField("m_YStack", Inst).GetValue(Chart), XYChartNETCtl.C_YStack())
        For i As Integer = 0 To numYScales.Length - 1
            stacks(i).NumYScales = numYScales(i)
            stacks(i).HeightPercentage = 100 \ numYScales.Length
        Next
    End Sub

    Private Sub Watch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Watch.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f IsNot Me AndAlso f.Modal Then
                ' Mono's message box keeps its text in a private field.
                Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Dialogs.Add(f.Text & ": " & If(text Is Nothing, "", text.GetValue(f)))
                If Answer Is Nothing Then f.Close() Else Answer(f)
            End If
        Next
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Watch.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

<CollectionDefinition("Chart", DisableParallelization:=True)>
Public Class ChartCollection
End Class
