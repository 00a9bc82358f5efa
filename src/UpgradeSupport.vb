''' <summary>
''' Holds three shared default instances, each created once at module initialization and reachable
''' from any code in this assembly.
''' </summary>
Module UpgradeSupport
    Friend ATVDBSys2CoreclsGlobal_definst As ATVDB2Exchanger.clsGlobal = New ATVDB2Exchanger.clsGlobal()
    Friend ATVSTDrawingsTLGeoTableData_definst As ATVSTDrawings.TLGeoTableData = New ATVSTDrawings.TLGeoTableData()
    Friend ATVSTDrawingsTLGeoTableDatum_definst As ATVSTDrawings.TLGeoTableDatum = New ATVSTDrawings.TLGeoTableDatum()
End Module
