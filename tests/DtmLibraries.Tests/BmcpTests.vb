Imports LANTAVIA.DTM.Comm_PB.BMCP
Imports Xunit

' The PROFIBUS slave parameter frame (BMCP) as the Profibus DTM data model builds and reads it.
Public Class BmcpTests

    ''' <summary>
    ''' AI and AI2 share the byte 0x94, so reading a frame must tell one AI2 from two AI modules.
    ''' </summary>
    Private Shared Function NewBmcp() As CSlaveBMCP
        Dim bmcp As New CSlaveBMCP(False)
        Assert.True(bmcp.AddModuleType("AI", "0x94", "Analog input"))
        Assert.True(bmcp.AddModuleType("AI2", "0x94,0x94", "Two analog inputs"))
        Assert.True(bmcp.AddModuleType("AO", "0xA4", "Analog output"))
        Return bmcp
    End Function

    <Fact>
    Public Sub Bmcp_BuiltFromFieldsAndModules_ReadsBackTheSame()
        Dim built = NewBmcp()
        built.Std_Slave_Type = "0x05"
        built.Std_C1_Timeout = "0x64"
        built.Prm_Ident_Number = "0x0B12"
        built.Prm_User_Prm_Data = "0102"
        built.Ext_Prm_Data = "AABB"
        Assert.True(built.SetModuleTypeID(1, "AO"))
        Assert.True(built.SetModuleTypeID(2, "AI2"))
        Assert.True(built.SetModuleTypeID(3, "AI"))
        ' The frame is a hex string holding the fields and the codes of the modules in slot order.
        Dim frame = built.GetBMCP()
        Assert.True(CSlaveBMCP.IsValidBMCP(frame))

        Dim read = NewBmcp()
        Assert.True(read.SetBMCP(frame))
        Assert.Equal(3, read.GetModulesCount())
        ' "94 94" is one AI2 module (the longest code), then one AI.
        Assert.Equal({"AO", "AI2", "AI"}, {read.GetModuleTypeID(1), read.GetModuleTypeID(2), read.GetModuleTypeID(3)})
        Assert.Equal("Two analog inputs", read.GetModuleDescription(2))
        ' The module code reads back as plain hex digits, without "0x" and separators.
        Assert.Equal("9494", read.GetModuleHexCode(2))
        Assert.Equal("0B12", read.Prm_Ident_Number)
        ' "0x64" reads back as four digits, "0064", and the ident number as "0B12".
        Assert.Equal("0064", read.Std_C1_Timeout)
        Assert.Equal("0102", read.Prm_User_Prm_Data)
        Assert.Equal("AABB", read.Ext_Prm_Data)
        ' Building again from the read frame gives the same frame.
        Assert.Equal(frame, read.GetBMCP())
    End Sub

    <Fact>
    Public Sub Bmcp_RefusesBrokenFramesAndSlotsAndKeepsItsModules()
        Dim bmcp = NewBmcp()
        Assert.True(bmcp.SetModuleTypeID(1, "AI"))
        Dim frame = bmcp.GetBMCP()
        ' With only slot 1 filled, slot 3 is refused, and the unknown type XX is refused for slot
        ' 2.
        Assert.False(bmcp.SetModuleTypeID(3, "AO"))
        Assert.False(bmcp.SetModuleTypeID(2, "XX"))
        Assert.False(CSlaveBMCP.IsValidBMCP(""))
        ' A frame shortened by one byte (two hex digits) is not valid.
        Assert.False(CSlaveBMCP.IsValidBMCP(frame.Substring(0, frame.Length - 2)))
        ' Turning 94 into B4 leaves a module code that no type matches, so the frame is refused.
        Assert.False(bmcp.SetBMCP(frame.Replace("94", "B4")))
        Assert.Equal("AI", bmcp.GetModuleTypeID(1))
        ' The refused frame changes nothing: slot 1 keeps AI and the empty slot 2 gives "".
        Assert.Equal("", bmcp.GetModuleTypeID(2))
    End Sub

End Class
