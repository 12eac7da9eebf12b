' The data layer of GarlaVan: see README.md.
