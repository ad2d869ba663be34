namespace IXRARIX.Design.Members.Steel
{
    /// <summary>
    /// Lightweight concrete is any material blend whose density (unit weight) falls in the range of 90 to 120 lb.ft3 (1442 to 1922
    /// kgm3). ACI 318-19[1] requires the mean density of the concrete is 115 ± 5lb/ft³ (1840 -+ 80kg/m³).
    /// </summary>
    public enum ConcreteWeight
    {
        /// <summary>
        /// Lightweight members are named by specified density. For example, L105 means 105 lb/ft3.
        /// </summary>
        N150, // Normal Weight or 150 lb/ft^3+
        L120, // Light weight concrete with specified density of 120 lb/ft3
        L115, // Light weight concrete with specified density of 115 lb/ft3
        L110, // Light weight concrete with specified density of 110 lb/ft3  
        L105, // Light weight concrete with specified density of 105 lb/ft3   
        L100, // Light weight concrete with specified density of 100 lb/ft3   
        L095, // Light weight concrete with specified density of 95 lb/ft3             
        L090, // Light weight concrete with specified density of 90 lb/ft3         
    }
}
