/*
 * Declares the entry points an add-in offers MapInfo Pro: Initialize receives the host object and
 * an MBX name, alongside Unload, About, Help and descriptive strings.
 */
using System;
using System.Diagnostics.Contracts;
using MapInfo.Types;
using MapInfo.Types.Data;

namespace CynoDor.Gis.MapInfo64.Contracts
{ 
    internal interface IMapInfoProAddIn
    {
        void Initialize(IMapInfoPro mapInfoApplication, string mbxname);
        void Unload();
        IMapBasicApplication ThisApplication { get; set; }
        string Name { get; }
        string Description { get; }
        string Version { get; }
        void About();
        void Help();

    }
}
