/*
 * Orders extraction templates by Name using culture-sensitive string.Compare, for non-generic
 * sorts; both arguments must be IExtractionTemplate instances.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Connectivity.BOM.BOMInterfaces;


namespace Connectivity.Explorer.Component
{
    public class TemplateComparer : IComparer
    {
        public int Compare(Object x, Object y)
        {
            IExtractionTemplate template1 = x as IExtractionTemplate;
            IExtractionTemplate template2 = y as IExtractionTemplate;
            return string.Compare(template1.Name, template2.Name);
        }

    }
}
