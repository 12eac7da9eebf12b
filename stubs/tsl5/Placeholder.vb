' Stand-in for the tsl5 assembly: see README.md (stubs/).
