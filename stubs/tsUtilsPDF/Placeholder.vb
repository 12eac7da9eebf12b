' Stand-in for the tsUtilsPDF assembly: see README.md (stubs/).
