' Stand-in for COM's ADODB (ActiveX Data Objects), which is absent here: a type and nothing more.
' Recordsets come from COM callers; Mono has no OLE DB, so a recordset cannot be read here and data
' is given through sg_cube.p_DataTable instead.
Namespace ADODB
    Public Class Recordset
    End Class
End Namespace
