' Stand-in for the WebCameraControl assembly: see README.md (stubs/).
