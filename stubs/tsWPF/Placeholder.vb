' Stand-in for the tsWPF assembly: see README.md (stubs/).
