' Stand-in for the DevExpress.Mvvm.v22.1 assembly: see README.md (stubs/).
