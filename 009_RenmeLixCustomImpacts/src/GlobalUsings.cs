// The string table and images of Custom Impacts are Common Impacts' (CIResourceLoader of 008).
global using CIResourceLoader = RenmeLix.CommonImpacts.CIResourceLoader;
