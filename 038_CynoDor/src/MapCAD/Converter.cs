/*
 * Holds one value of any type behind IConverter, storing it at construction and exposing it
 * read-only through Value.
 */
using System;
using MapInfo.Engine;
using MapInfo.Mapping;
using MapInfo.Data;
using System.AddIn;
using MapInfo.Engine.UI;
using System.Windows.Controls;
using System.Windows;
using MapInfo.UI;
using System.Windows.Media.Animation;
using MapInfo.Geometry;

namespace MapCAD
{
    internal class Converter<T> : IConverter<T>
    {
        /// <summary>
        /// Assigned only in the constructor, so the stored value is never replaced afterwards.
        /// </summary>
        private T _Value;
        public T Value { get { return _Value; } }
        public Converter(T value)
        {
            _Value = value;
        }
    }
}
