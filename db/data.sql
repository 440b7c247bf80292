-- The system-master row for company 1, the company of the shipped settings (src/INI).
INSERT INTO SYSTM (KAISYA, HASU, SIDENGYO, IDDENGYO, TADENGYO, S_TIME) VALUES (1, 1, 100, 100, 100, 530);
