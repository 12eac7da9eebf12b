' Stand-in for the DevExpress.Xpf.Docking.v22.1 assembly: see README.md (stubs/).
