' Stand-in for the tsZIP assembly: see README.md (stubs/).
