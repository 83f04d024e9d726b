' Stand-in for the maker's common library ZENLELIX.ZENLELIXCommon (not served by any registry).
Friend Module StandInInfo
End Module
