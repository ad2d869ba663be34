/*
 * Plain data for a user load: source, name, magnitude text and child load strings.
 */
using System;
using System.Collections.Generic;

namespace IXRARIX.UI.Dialogs.LoadHelper
{
    public class UserLoad
    {
        public string LoadSource;
        public string LoadName;
        public string LoadMagnitude;

        public List<String> ChildLoads;
    }
}
