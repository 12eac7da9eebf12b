' Stand-in for the DevExpress.Xpf.LayoutControl.v22.1 assembly: see README.md (stubs/).
