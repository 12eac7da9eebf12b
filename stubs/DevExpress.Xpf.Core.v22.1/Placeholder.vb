' Stand-in for the DevExpress.Xpf.Core.v22.1 assembly: see README.md (stubs/).
