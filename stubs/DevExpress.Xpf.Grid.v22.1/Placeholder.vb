' Stand-in for the DevExpress.Xpf.Grid.v22.1 assembly: see README.md (stubs/).
