-- Seed of the devices area (issue 21): the scale, labels, the OIC fiscal printer, scanner orders.
-- A workstation with the devices (WTrgP started with OZN=UREDI) gets one tile box of their
-- screens from KonfMeniUser, as an installation names its menus (SP_Podigni_KonfMeniUser @OznPC).
INSERT INTO KonfMeniUser (Grupa_Kor, OznPC, Rbr, PodMeni, Moznost) VALUES
    (NULL, 'UREDI', 1, 'KMeni1Uredi', 'a-magstavr'),
    (NULL, 'UREDI', 2, 'KMeni1Uredi', 'a-pec_labeli'),
    (NULL, 'UREDI', 3, 'KMeni1Uredi', 'a-nar-odscanpal');
