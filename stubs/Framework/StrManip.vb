' Stands in for the framework's WELNONOFRW.FRW.TTDeveloper.StrManip: DataSet to XML and back.
Imports System.IO

Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip
        ''' <summary>The DataSet's XML: root element named by DataSetName, one element a row named by its table.</summary>
        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function

        ''' <summary>Reads such XML back into a DataSet, after the schema when one is given.</summary>
        Public Function FnXMLToDS(ByVal xml As String, Optional ByVal schema As String = "") As DataSet
            Dim ds As New DataSet
            If schema <> "" Then ds.ReadXmlSchema(New StringReader(schema))
            ds.ReadXml(New StringReader(xml))
            Return ds
        End Function
    End Class
End Namespace
