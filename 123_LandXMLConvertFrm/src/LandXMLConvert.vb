''' <summary>
''' The converter form, stored by frmLandXMLConvert's Load handler. ModConvert hands it to the
''' conversion modules, which read its check boxes and step its progress bar late-bound.
''' </summary>
Module LandXMLConvert
    Public frmMain As frmLandXMLConvert
End Module
