#!/bin/bash
# Drops and reloads the stand-in's databases (CDN_KNF_Konfiguracja, CDN_Demo, CDN_Demo2) from
# db/*.sql, for tests that want a clean sample; starts whatever is not running yet.
exec "$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)/start.sh" --reset
