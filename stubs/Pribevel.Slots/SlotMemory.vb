' Stand-in for the Pribevel slots library, which no registry serves: the memory that the programs on
' one machine share. Slots 0 to 999 each hold a Double, 8 bytes little-endian at byte offset slot * 8,
' in the file Pribevel.Slots.dat of the temp folder, mapped into memory, so that what one process
' writes every other process that maps the file reads at once.
Public Module SlotMemory
    Private Const SlotCount As Integer = 1000
    Private ReadOnly View As MemoryMappedViewAccessor = OpenView()

    Private Function OpenView() As MemoryMappedViewAccessor
        Dim fs As New FileStream(Path.Combine(Path.GetTempPath(), "Pribevel.Slots.dat"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        If fs.Length < SlotCount * 8 Then fs.SetLength(SlotCount * 8)
        Return MemoryMappedFile.CreateFromFile(fs, Nothing, SlotCount * 8, MemoryMappedFileAccess.ReadWrite, HandleInheritability.None, False).CreateViewAccessor()
    End Function

    Public Function ReadSlot(ByVal slot As Integer) As Double
        Return View.ReadDouble(slot * 8L)
    End Function

    Public Sub WriteSlot(ByVal slot As Integer, ByVal value As Double)
        View.Write(slot * 8L, value)
    End Sub
End Module
