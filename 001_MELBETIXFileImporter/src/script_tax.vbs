' Index script for the file importer: returns the index XML of one file, with the
' retcode, retmsg and index that DirInfo.BuildXML reads.
Function GenIdxXML(strPath, strFile)
    Dim strIndex
    strIndex = "<index><drawer>" & strMELBETIXDrawerID & "</drawer><name>" & strFile & "</name></index>"
    GenIdxXML = "<result><retcode>0</retcode><retmsg>OK</retmsg>" & strIndex & "</result>"
End Function
