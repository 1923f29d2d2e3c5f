-- Stand-in for SQL Server: procedure SP_Podigni_KonfMeniUser @Grupa_Kor or @OznPC (the caller
-- gives one of them). Menu rows PodMeni, Moznost, grouped by PodMeni in menu order.
SELECT PodMeni, Moznost FROM KonfMeniUser
WHERE Grupa_Kor = @Grupa_Kor OR OznPC = @OznPC
ORDER BY Rbr;
