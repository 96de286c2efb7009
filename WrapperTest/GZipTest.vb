' Declares GZipTest with no members; gzip round trips are tested in CompressTest.
Option Strict On
Option Explicit On

Public Class GZipTest

End Class
